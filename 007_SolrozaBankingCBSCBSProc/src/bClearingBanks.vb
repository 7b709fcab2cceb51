' Loads, edits and saves one clearing-bank record for a city through the dClearingBanks data
' layer. The loaded row is kept in rsMain and its columns are exposed as properties. GetRecord or
' GetRecordByCity_BankCode fills rsMain and copies row 0 into the backing fields; callers then set
' properties and call InsertUpdateRecord, which copies them back into row 0 with FillRs and passes
' the table to the data layer. On update, RecordChanges first compares the stored row with the
' properties and writes one change-history entry per differing column, all under one batch number.
' The list and duplicate-check functions pass straight through to the data layer.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Between a load and a save, the record's values live only in the mvar fields. rsMain keeps the
''' row as it was read, which is what update mode compares against, so a load must come before an
''' update.
''' </summary>
Public Class bClearingBanks
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to every LANVOVEXError call together with the method name so a rethrown error names its
    ''' source.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClearingBanks"
    Dim mvarCode As Integer
    Dim mvarName As String
    Dim mvarAddress1 As String
    Dim mvarAddress2 As String
    Dim mvarAddress3 As String
    Dim mvarCity As String
    Dim mvarPin As String
    Dim mvarAgentCode As Integer
    ''' <summary>
    ''' Stored as DBNull whenever it is 0, and read back as 0 when the column is null.
    ''' </summary>
    Dim mvarClearingMarking As Short
    Dim mvarCityCode As Short
    ''' <summary>
    ''' Char fields start as ControlChars.NullChar until set. FillRs turns that, or a blank, into
    ''' "0", the same default FillProperties uses for a null column.
    ''' </summary>
    Dim mvarClgHouse1 As Char
    Dim mvarClgHouse2 As Char
    Dim mvarClgHouse3 As Char
    Dim mvarClgHouse4 As Char
    ''' <summary>
    ''' Like ClearingMarking, 0 is written as DBNull and a null column reads back as 0.
    ''' </summary>
    Dim mvarStatus As Short
    Dim mvarIsSelfBank As Short
    ''' <summary>
    ''' Drawn once per RecordChanges run, so every history entry from one update shares the same
    ''' batch number.
    ''' </summary>
    Dim iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges as soon as any compared column differs; nothing in this class
    ''' sets it back to False.
    ''' </summary>
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' Caller-supplied values copied into every change-history entry. CorrectedOpr fills both
    ''' operator arguments and CorrectedNode fills the node argument.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer

    ''' <summary>
    ''' Holds the table last returned by the data layer. FillProperties, FillRs and RecordChanges
    ''' all work on its first row only.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Written as DBNull when 0, so a record with Code 0 is saved with a null code.
    ''' </summary>
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    Public Property Address1() As String
        Get
            Address1 = mvarAddress1
        End Get
        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property
    Public Property Address2() As String
        Get
            Address2 = mvarAddress2
        End Get
        Set(ByVal Value As String)
            mvarAddress2 = Value
        End Set
    End Property
    Public Property Address3() As String
        Get
            Address3 = mvarAddress3
        End Get
        Set(ByVal Value As String)
            mvarAddress3 = Value
        End Set
    End Property
    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property
    Public Property Pin() As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal Value As String)
            mvarPin = Value
        End Set
    End Property
    Public Property AgentCode() As Integer
        Get
            AgentCode = mvarAgentCode
        End Get
        Set(ByVal Value As Integer)
            mvarAgentCode = Value
        End Set
    End Property
    Public Property ClearingMarking() As Short
        Get
            ClearingMarking = mvarClearingMarking
        End Get
        Set(ByVal Value As Short)
            mvarClearingMarking = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other numeric properties, FillRs writes CityCode as it stands, so 0 is saved as 0
    ''' and not DBNull. RecordChanges does not compare it, so a changed city never produces a
    ''' history entry.
    ''' </summary>
    Public Property CityCode() As Short
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCityCode = Value
        End Set
    End Property
    ''' <summary>
    ''' The four ClgHouse properties behave alike: null reads as '0', NullChar or blank writes as
    ''' "0", and changes are compared as trimmed strings.
    ''' </summary>
    Public Property ClgHouse1() As Char
        Get
            ClgHouse1 = mvarClgHouse1
        End Get
        Set(ByVal Value As Char)
            mvarClgHouse1 = Value
        End Set
    End Property
    Public Property ClgHouse2() As Char
        Get
            ClgHouse2 = mvarClgHouse2
        End Get
        Set(ByVal Value As Char)
            mvarClgHouse2 = Value
        End Set
    End Property
    Public Property ClgHouse3() As Char
        Get
            ClgHouse3 = mvarClgHouse3
        End Get
        Set(ByVal Value As Char)
            mvarClgHouse3 = Value
        End Set
    End Property
    Public Property ClgHouse4() As Char
        Get
            ClgHouse4 = mvarClgHouse4
        End Get
        Set(ByVal Value As Char)
            mvarClgHouse4 = Value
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
    Public Property IsSelfBank() As Short
        Get
            IsSelfBank = mvarIsSelfBank
        End Get
        Set(ByVal Value As Short)
            mvarIsSelfBank = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the fields, replacing nulls with 0, "" or '0'. Both callers run
    ''' it only after checking that the table has at least one row, since Rows(0) would throw on an
    ''' empty table.
    ''' </summary>
    Private Sub FillProperties()
        Dim m_Context As DataTable
        Try
            m_Context = rsMain
            With m_Context
                ' IIf evaluates both branches, but only the chosen value is converted to the
                ' property type, so a DBNull in the unused branch does no harm.
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                Address1 = IIf(IsDBNull(.Rows(0).Item("Address1")), "", .Rows(0).Item("Address1"))
                Address2 = IIf(IsDBNull(.Rows(0).Item("Address2")), "", .Rows(0).Item("Address2"))
                Address3 = IIf(IsDBNull(.Rows(0).Item("Address3")), "", .Rows(0).Item("Address3"))
                Pin = IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin"))
                City = IIf(IsDBNull(.Rows(0).Item("City")), "", .Rows(0).Item("City"))
                AgentCode = IIf(IsDBNull(.Rows(0).Item("AgentCode")), 0, .Rows(0).Item("AgentCode"))
                ClearingMarking = IIf(IsDBNull(.Rows(0).Item("ClearingMarking")), 0, .Rows(0).Item("ClearingMarking"))
                CityCode = IIf(IsDBNull(.Rows(0).Item("CityCode")), 0, .Rows(0).Item("CityCode"))
                ' A null ClgHouse column becomes the character '0', the same value FillRs writes
                ' for an unset char. A load followed by a save therefore stores "0" where the
                ' column was null.
                mvarClgHouse1 = IIf(IsDBNull(.Rows(0).Item("ClgHouse1")), "0", .Rows(0).Item("ClgHouse1"))
                mvarClgHouse2 = IIf(IsDBNull(.Rows(0).Item("ClgHouse2")), "0", .Rows(0).Item("ClgHouse2"))
                mvarClgHouse3 = IIf(IsDBNull(.Rows(0).Item("ClgHouse3")), "0", .Rows(0).Item("ClgHouse3"))
                mvarClgHouse4 = IIf(IsDBNull(.Rows(0).Item("ClgHouse4")), "0", .Rows(0).Item("ClgHouse4"))
                ' The string "0" is converted to the Short 0 on assignment, so a null Status ends
                ' up as 0, exactly as the numeric 0 does for IsSelfBank.
                mvarStatus = IIf(IsDBNull(.Rows(0).Item("Status")), "0", .Rows(0).Item("Status"))
                mvarIsSelfBank = IIf(IsDBNull(.Rows(0).Item("IsSelfBank")), 0, .Rows(0).Item("IsSelfBank"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes the fields into row 0 and turns 0 or "" back into DBNull.
    ''' A column that loaded as null therefore saves as null again. A column that genuinely held 0
    ''' or an empty string is also saved as null.
    ''' </summary>
    Private Sub FillRs()
        Dim m_Context As DataTable
        Try
            m_Context = rsMain
            With m_Context
                ' Example: Code 0 gives DBNull, and Code 15 gives 15.
                .Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0).Item("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
                .Rows(0).Item("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
                .Rows(0).Item("Address3") = IIf(Address3 = "", DBNull.Value, Address3)
                .Rows(0).Item("City") = IIf(City = "", DBNull.Value, City)
                .Rows(0).Item("Pin") = IIf(Pin = "", DBNull.Value, Pin)
                .Rows(0).Item("AgentCode") = IIf(AgentCode = 0, DBNull.Value, AgentCode)
                .Rows(0).Item("ClearingMarking") = IIf(ClearingMarking = 0, DBNull.Value, ClearingMarking)
                ' Written unchanged, so CityCode 0 is stored as 0 rather than DBNull.
                .Rows(0).Item("CityCode") = CityCode
                ' NullChar is what an unset Char holds, and a space trims to "". Both cases give
                ' "0"; any other character is stored as it is.
                .Rows(0).Item("ClgHouse1") = IIf(mvarClgHouse1 = ControlChars.NullChar OrElse mvarClgHouse1.ToString.Trim = "", "0", mvarClgHouse1)
                .Rows(0).Item("ClgHouse2") = IIf(mvarClgHouse2 = ControlChars.NullChar OrElse mvarClgHouse2.ToString.Trim = "", "0", mvarClgHouse2)
                .Rows(0).Item("ClgHouse3") = IIf(mvarClgHouse3 = ControlChars.NullChar OrElse mvarClgHouse3.ToString.Trim = "", "0", mvarClgHouse3)
                .Rows(0).Item("ClgHouse4") = IIf(mvarClgHouse4 = ControlChars.NullChar OrElse mvarClgHouse4.ToString.Trim = "", "0", mvarClgHouse4)
                ' Example: Status 0 gives DBNull and Status 2 gives 2. IsSelfBank below follows
                ' the same rule.
                .Rows(0).Item("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
                .Rows(0).Item("IsSelfBank") = IIf(mvarIsSelfBank = 0, DBNull.Value, mvarIsSelfBank)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    Private Sub SaveAll()
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. Otherwise it falls through
    ''' with the default False and the fields keep their earlier values. The CityCode parameter
    ''' hides the CityCode property inside this method.
    ''' </summary>
    Public Function GetRecord(ByVal CityCode As Integer, ByVal BankID As Integer) As Boolean
        Dim dp As dClearingBanks
        Try
            dp = New dClearingBanks
            ' rsMain is replaced by whatever table comes back, even an empty one, so a failed
            ' lookup also discards the previously loaded row.
            rsMain = dp.GetRecord(CityCode, BankID, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values. For an insert it adds a row and then logs one history
    ''' entry. For an update it logs every changed column before overwriting the row. Returns the
    ''' data layer's result. UpdateMode is passed ByRef but is only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim m_Row As System.Data.DataRow
        Dim m_Que As String
        Dim r_bok As Boolean
        Dim dp As dClearingBanks
        Dim rsSerial As DataTable
        Try
            dp = New dClearingBanks
            ' Insert mode always reloads rsMain through GetRecord with bank 0 and the current
            ' CityCode, and update mode does so when nothing was loaded. GetRecord's assignment
            ' replaces the empty table created here.
            If (rsMain Is Nothing) Or (UpdateMode = DataUpdateEnum.Insert) Then
                rsMain = New DataTable()
                Call GetRecord(CityCode, 0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Creates a row from the reloaded table's columns and appends it, so the new
                ' record has the table's schema.
                m_Row = rsMain.NewRow
                rsMain.Rows.Add(m_Row)
            End If
            ' RecordChanges must run before FillRs. Once FillRs has copied the properties into row
            ' 0, the row and the properties match and no differences could be found.
            If UpdateMode = (DataUpdateEnum.Update) Then
                RecordChanges()
            End If
            FillRs()
            ' The whole rsMain table is handed to the data layer. The Boolean it returns becomes
            ' this method's result.
            r_bok = dp.InsertUpdateRecord(rsMain)
            ' An insert gets a single history entry. It records the new Code against the current
            ' CityCode and is written only after the data-layer call has returned.
            If UpdateMode = (DataUpdateEnum.Insert) Then
                ADDChangeHistory(9999, "ClearingBanks", "Code", Code, "New Code " & Code, Code, 0, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, Code,
                               CityCode, Nothing, Nothing, 0)
            End If
            InsertUpdateRecord = r_bok
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the data layer. intListOpt selects the list variant and CityCode limits it
    ''' to one city; any error is rethrown with this method's name.
    ''' </summary>
    Public Function GetList(ByVal intListOpt As Enums.EnumClass.myListOptions, ByVal CityCode As Integer) As DataTable
        Dim dp As dClearingBanks
        Try
            dp = New dClearingBanks
            GetList = dp.GetList(intListOpt, CityCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through that returns the data layer's agent list for the given city code unchanged.
    ''' </summary>
    Public Function GetAgentList(ByVal intCityCd As Short) As DataTable
        Dim oDP As dClearingBanks
        Try
            oDP = New dClearingBanks
            Return oDP.GetAgentList(intCityCd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentList", gModuleName)
        Finally
            oDP = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's answer for the city and clearing bank code pair as it is. It does
    ''' not touch rsMain or the fields.
    ''' </summary>
    Public Function CheckDuplicate(ByVal intCityCode As Short, ByVal ClgBankCode As Integer) As Boolean
        Dim oDP As dClearingBanks
        Try
            oDP = New dClearingBanks
            Return oDP.CheckDuplicate(intCityCode, ClgBankCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName)
        Finally
            oDP = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through returning the data layer's bank list for one city. rsMain is left untouched.
    ''' </summary>
    Public Function GetBanksListByCityCode(ByVal intCityCode As Short) As DataTable
        Dim oDP As dClearingBanks
        Try
            oDP = New dClearingBanks
            Return oDP.GetBanksListByCityCode(intCityCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBanksListByCityCode", gModuleName)
        Finally
            oDP = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetRecord, but looks the record up by city and bank code. It returns False and
    ''' keeps the old field values when no row comes back.
    ''' </summary>
    Public Function GetRecordByCity_BankCode(ByVal intCityCode As Short, ByVal intBkCode As Short) As Boolean
        Dim oDP As dClearingBanks
        Try
            oDP = New dClearingBanks
            rsMain = oDP.GetRecordByCity_BankCode(intCityCode, intBkCode)
            ' The result is set before FillProperties runs. If filling throws, the exception is
            ' rethrown, so a caller never receives True for a row that was not copied.
            If rsMain.Rows.Count <> 0 Then
                GetRecordByCity_BankCode = True
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCity_BankCode", gModuleName)
        Finally
            oDP = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares row 0 of rsMain, as loaded, with the current properties and logs one AddChanges
    ''' entry per differing column, including the old and new values. Code and CityCode are not
    ''' compared. All entries share one working date and one batch number fetched at the start.
    ''' </summary>
    Private Sub RecordChanges()
        Dim m_Context As DataTable
        Dim pWorkingDate As Object
        Dim dp As bChangeHistory
        Try
            ' The working date and batch number are fetched before any comparison. A batch number
            ' is therefore consumed even when no column has changed.
            pWorkingDate = FetchWorkingDate(9999)
            iBatchID = (New bRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            m_Context = rsMain
            dp = New bChangeHistory
            With m_Context
                ' Concatenating with "" turns a Nothing property into "" so Trim cannot fail, and
                ' DBNull.ToString also gives "". Example: a stored null Name and an empty property
                ' compare equal. "ABC " against "ABC" also matches after trimming, so neither case
                ' logs an entry.
                If rsMain.Rows(0).Item("Name").ToString.Trim <> String.Concat(Name, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "Name", rsMain.Rows(0).Item("Name").ToString.Trim, "Old Name : " + rsMain.Rows(0).Item("Name").ToString.Trim, String.Concat(Name, "").Trim, "New Name: " + String.Concat(Name, "").Trim,
                                Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("Address1").ToString.Trim <> String.Concat(Address1, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "Address1", rsMain.Rows(0).Item("Address1").ToString.Trim, "Old Address1 : " + rsMain.Rows(0).Item("Address1").ToString.Trim, String.Concat(Address1, "").Trim, "New Address1: " + String.Concat(Address1, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("Address2").ToString.Trim <> String.Concat(Address2, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "Address2", rsMain.Rows(0).Item("Address2").ToString.Trim, "Old Address2 : " + rsMain.Rows(0).Item("Address2").ToString.Trim, String.Concat(Address2, "").Trim, "New Address2: " + String.Concat(Address2, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("Address3").ToString.Trim <> String.Concat(Address3, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "Address3", rsMain.Rows(0).Item("Address3").ToString.Trim, "Old Address3 : " + rsMain.Rows(0).Item("Address3").ToString.Trim, String.Concat(Address3, "").Trim, "New Address3: " + String.Concat(Address3, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("City").ToString.Trim <> String.Concat(City, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "City", rsMain.Rows(0).Item("City").ToString.Trim, "Old City : " + rsMain.Rows(0).Item("City").ToString.Trim, String.Concat(City, "").Trim, "New City: " + String.Concat(City, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("Pin").ToString.Trim <> String.Concat(Pin, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "Pin", rsMain.Rows(0).Item("Pin").ToString.Trim, "Old Pin : " + rsMain.Rows(0).Item("Pin").ToString.Trim, String.Concat(Pin, "").Trim, "New Pin: " + String.Concat(Pin, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                ' Numeric columns go through GetIntegerValue or GetShortValue before they are
                ' compared with the property, rather than being compared as strings.
                If GetIntegerValue(rsMain.Rows(0).Item("AgentCode")) <> AgentCode Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "AgentCode", GetIntegerValue(rsMain.Rows(0).Item("AgentCode")), "Old AgentCode: " & GetIntegerValue(rsMain.Rows(0).Item("AgentCode")), AgentCode, "New AgentCode: " & AgentCode, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If

                If GetShortValue(rsMain.Rows(0).Item("ClearingMarking")) <> ClearingMarking Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "ClearingMarking", GetShortValue(rsMain.Rows(0).Item("ClearingMarking")), "Old ClearingMarking: " & GetShortValue(rsMain.Rows(0).Item("ClearingMarking")), ClearingMarking, "New ClearingMarking: " & ClearingMarking, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                ' The Char property is turned into a one-character string by the concatenation. It
                ' is then compared with the trimmed column text, so a stored "0" matches the char
                ' '0'.
                If rsMain.Rows(0).Item("ClgHouse1").ToString.Trim <> String.Concat(ClgHouse1, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "ClgHouse1", rsMain.Rows(0).Item("ClgHouse1").ToString.Trim, "Old ClgHouse1 : " + rsMain.Rows(0).Item("ClgHouse1").ToString.Trim, String.Concat(ClgHouse1, "").Trim, "New ClgHouse1: " + String.Concat(ClgHouse1, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("ClgHouse2").ToString.Trim <> String.Concat(ClgHouse2, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "ClgHouse2", rsMain.Rows(0).Item("ClgHouse2").ToString.Trim, "Old ClgHouse2 : " + rsMain.Rows(0).Item("ClgHouse2").ToString.Trim, String.Concat(ClgHouse2, "").Trim, "New ClgHouse2: " + String.Concat(ClgHouse2, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("ClgHouse3").ToString.Trim <> String.Concat(ClgHouse3, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "ClgHouse3", rsMain.Rows(0).Item("ClgHouse3").ToString.Trim, "Old ClgHouse3 : " + rsMain.Rows(0).Item("ClgHouse3").ToString.Trim, String.Concat(ClgHouse3, "").Trim, "New ClgHouse3: " + String.Concat(ClgHouse3, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("ClgHouse4").ToString.Trim <> String.Concat(ClgHouse4, "").Trim Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "ClgHouse4", rsMain.Rows(0).Item("ClgHouse4").ToString.Trim, "Old ClgHouse4 : " + rsMain.Rows(0).Item("ClgHouse4").ToString.Trim, String.Concat(ClgHouse4, "").Trim, "New ClgHouse4: " + String.Concat(ClgHouse4, "").Trim, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                ' Status and IsSelfBank are compared as Shorts. A stored value and a property that
                ' differ only in formatting still compare equal.
                If GetShortValue(rsMain.Rows(0).Item("Status")) <> Status Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "Status", GetShortValue(rsMain.Rows(0).Item("Status")), "Old Status: " & GetShortValue(rsMain.Rows(0).Item("Status")), Status, "New Status: " & Status, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0).Item("IsSelfBank")) <> IsSelfBank Then
                    bDataChanged = True
                    dp.AddChanges(9999, iBatchID, "ClearingBanks", "IsSelfBank", GetShortValue(rsMain.Rows(0).Item("IsSelfBank")), "Old IsSelfBank: " & GetShortValue(rsMain.Rows(0).Item("IsSelfBank")), IsSelfBank, "New IsSelfBank: " & IsSelfBank, Code, 0, pWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Code, CityCode, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
