' Keeps one charges-master record in memory as properties. It loads the record through
' dChargesMaster into the rsMain table and, before saving, writes the properties back into that
' same table. GetRecord fills rsMain and copies row 0 into the properties with FillProperties.
' Callers then change properties, check IsValid and call InsertUpdateRecord; on update, that
' method first runs RecordChanges to log each column that differs from the loaded row through
' bChangeHistory, and then FillRs overwrites row 0. PassReject reuses this path to authorise a
' record with status 1 or 9, while the list and numbering methods open a new dChargesMaster per
' call and return its result. Each failure is rethrown through LANVOVEXError, tagged with the
' method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Classes
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' One instance tracks a single charges record at a time; to work on another record, call GetRecord
''' again so that rsMain and the properties describe the same row.
''' </summary>
Public Class bChargesMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to every LANVOVEXError call together with the method name, so a wrapped exception
    ''' shows where it was raised.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesMaster"

    ''' <summary>
    ''' Backing fields for the properties below; 0 and the empty string stand for database nulls,
    ''' because FillProperties maps DBNull to them and FillRs maps them back.
    ''' </summary>
    Private mvarChargesNo As Short
    Private mvarDescription As String
    Private mvarIsPeriodical As String
    Private mvarCorrectionNotAllowed As Short
    Private mvarGroupCode As Short
    Private mvarSupervisor As Integer
    Private mvarOperator As Integer
    Private mvarIsAuthorised As Byte
    ''' <summary>
    ''' Held as Object, unlike the other fields, and filled through GetDateFromDB and written
    ''' through GetDateForDB instead of the 0/DBNull mapping.
    ''' </summary>
    Private mvarAuthorisationDate As Object
    Private mvarStatus As Byte
    Private mvarIsApplicable As Byte
    Private mvarFreeMonthsForChg As Short
    ''' <summary>
    ''' Table loaded by GetRecord; FillProperties, FillRs and RecordChanges touch only Rows(0), so
    ''' it must hold at least one row before any of them runs.
    ''' </summary>
    Private rsMain As DataTable
    'variable to hold the error string
    Public ErrorStr As String
    ''' <summary>
    ''' Set to True by RecordChanges whenever a column differs; nothing in this class sets it back
    ''' to False.
    ''' </summary>
    Private bDataChanged As Boolean
    'variable to hold the batchid in which changes are done
    Public iBatchID As Integer
    ''' <summary>
    ''' Passed as the operator arguments to both ADDChangeHistory and AddChanges; this class only
    ''' reads it, so the caller must set it before saving.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    ''' <summary>
    ''' Forwarded unchanged into every change-history entry; like LastCorrectionOpr it is never
    ''' assigned here.
    ''' </summary>
    Public CorrectedNode As Integer

    Public Property IsApplicable() As Byte
        Get
            IsApplicable = mvarIsApplicable
        End Get
        Set(ByVal Value As Byte)
            mvarIsApplicable = Value
        End Set
    End Property

    ''' <summary>
    ''' Key of the record; InsertUpdateRecord and IsExisting look up by this value, and IsValid
    ''' rejects zero or below.
    ''' </summary>
    Public Property ChargesNo() As Short
        Get
            ChargesNo = mvarChargesNo
        End Get
        Set(ByVal Value As Short)
            mvarChargesNo = Value
        End Set
    End Property

    Public Property CorrectionNotAllowed() As Short
        Get
            CorrectionNotAllowed = mvarCorrectionNotAllowed
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionNotAllowed = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    Public Property IsPeriodical() As String
        Get
            IsPeriodical = mvarIsPeriodical
        End Get
        Set(ByVal Value As String)
            mvarIsPeriodical = Value
        End Set
    End Property

    Public Property GroupCode() As Short
        Get
            GroupCode = mvarGroupCode
        End Get
        Set(ByVal Value As Short)
            mvarGroupCode = Value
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

    ''' <summary>
    ''' Named Operator1, but mapped to the Operator column in FillProperties, FillRs and
    ''' RecordChanges.
    ''' </summary>
    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject sets this to 1 whether the record is passed or rejected.
    ''' </summary>
    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Byte)
            mvarIsAuthorised = Value
        End Set
    End Property

    Public Property AuthorisationDate() As Object
        Get
            AuthorisationDate = mvarAuthorisationDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject sets 1 on pass and 9 on reject; FillRs stores 0 as DBNull.
    ''' </summary>
    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Byte)
            mvarStatus = Value
        End Set
    End Property

    Public Property FreeMonthsForChg() As Short
        Get
            FreeMonthsForChg = mvarFreeMonthsForChg
        End Get
        Set(ByVal Value As Short)
            mvarFreeMonthsForChg = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning a DBNull column into 0 or an empty
    ''' string, so a value saved by FillRs and reloaded keeps the same property value. It throws if
    ''' rsMain has no rows, which is why GetRecord checks the count first.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' Option Strict Off lets the Object returned by IIf narrow to Short and Byte
                ' here. A column value outside a property's range fails the conversion and is
                ' rethrown through LANVOVEXError.
                ChargesNo = IIf(IsDBNull(.Rows(0).Item("ChargesNo")), 0, .Rows(0).Item("ChargesNo"))
                Description = IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description"))
                IsPeriodical = IIf(IsDBNull(.Rows(0).Item("IsPeriodical")), "", .Rows(0).Item("IsPeriodical"))
                GroupCode = IIf(IsDBNull(.Rows(0).Item("GroupCode")), 0, .Rows(0).Item("GroupCode"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Operator1 = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                IsAuthorised = IIf(IsDBNull(.Rows(0).Item("IsAuthorised")), 0, .Rows(0).Item("IsAuthorised"))
                ' The date goes through GetDateFromDB instead of the IIf null test used for the
                ' other columns.
                AuthorisationDate = GetDateFromDB(.Rows(0).Item("AuthorisationDate"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                IsApplicable = IIf(IsDBNull(.Rows(0).Item("IsApplicable")), 0, .Rows(0).Item("IsApplicable"))
                FreeMonthsForChg = IIf(IsDBNull(.Rows(0).Item("FreeMonthsForChg")), 0, .Rows(0).Item("FreeMonthsForChg"))
                CorrectionNotAllowed = IIf(IsDBNull(.Rows(0).Item("CorrectionNotAllowed")), 0, .Rows(0).Item("CorrectionNotAllowed"))
            End With
        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes each property into row 0 of rsMain and turns 0 or an empty
    ''' string into DBNull. For example GroupCode 0 is stored as DBNull and reads back as 0, while
    ''' GroupCode 4 is stored as 4.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("ChargesNo") = CObj(IIf(ChargesNo = 0, DBNull.Value, ChargesNo))
                .Rows(0).Item("Description") = CObj(IIf(Description = "", DBNull.Value, Description))
                .Rows(0).Item("IsPeriodical") = CObj(IIf(IsPeriodical = "", DBNull.Value, IsPeriodical))
                .Rows(0).Item("GroupCode") = CObj(IIf(GroupCode = 0, DBNull.Value, GroupCode))
                .Rows(0).Item("supervisor") = CObj(IIf(Supervisor = 0, DBNull.Value, Supervisor))
                .Rows(0).Item("operator") = CObj(IIf(Operator1 = 0, DBNull.Value, Operator1))
                .Rows(0).Item("IsAuthorised") = CObj(IIf(IsAuthorised = 0, DBNull.Value, IsAuthorised))
                .Rows(0).Item("AuthorisationDate") = GetDateForDB(AuthorisationDate)
                .Rows(0).Item("Status") = CObj(IIf(Status = 0, DBNull.Value, Status))
                .Rows(0).Item("IsApplicable") = CObj(IIf(IsApplicable = 0, DBNull.Value, IsApplicable))
                .Rows(0).Item("FreeMonthsForChg") = CObj(IIf(FreeMonthsForChg = 0, DBNull.Value, FreeMonthsForChg))
                ' CorrectionNotAllowed is written as it stands, so 0 is stored as 0 rather than
                ' DBNull, unlike the other numeric columns.
                .Rows(0).Item("CorrectionNotAllowed") = CorrectionNotAllowed
            End With
        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for pChargesNo into rsMain and, when a row comes back, into the properties.
    ''' Returns True only when a row was found; with zero rows it ends with its default False, the
    ''' properties keep their earlier values and rsMain holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pChargesNo As EnumCharges.ChargesEnum) As Boolean
        'retrieve a record and return true or false
        Dim dChargesMaster As dChargesMaster
        Try
            dChargesMaster = New dChargesMaster
            rsMain = dChargesMaster.GetRecord(pChargesNo)
            ' This count check protects FillProperties, which reads Rows(0) without checking.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally

            dChargesMaster = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties and returns the data layer's result. Insert appends a blank row
    ''' to rsMain; Update first logs field differences. FillRs then copies the properties into row
    ''' 0, and dChargesMaster persists the table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim bRetVal As Boolean
        Dim dChargesMaster As dChargesMaster

        Try
            dChargesMaster = New dChargesMaster
            ' When nothing has been loaded yet, GetRecord fetches the table for the current
            ' ChargesNo so that the columns FillRs writes exist; if it finds a row, it also copies
            ' that row into the properties and replaces values not yet saved.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(ChargesNo)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim rowNew As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(rowNew)
            End If
            ' RecordChanges must run before FillRs, because it compares the values still in row 0
            ' with the properties; after FillRs the two would match and no history would be
            ' written.
            If Not rsMain Is Nothing And UpdateMode = EnumClass.DataUpdateEnum.Update Then
                RecordChanges()
            End If
            FillRs()
            bRetVal = dChargesMaster.InsertUpdateRecord(rsMain)

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' An insert logs one summary entry for the new ChargesNo instead of per-field
                ' entries, using business date 9999 as RecordChanges does; it is written whatever
                ' bRetVal holds.
                ADDChangeHistory(9999, "ChargesMaster", "ChargesNo", ChargesNo, "New ChargesNo " & ChargesNo, ChargesNo, 0, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, ChargesNo, 0, Nothing, Nothing, 0)
            End If

            If bRetVal = True Then
            End If

            Return bRetVal
        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally

            dChargesMaster = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Reports whether a record exists for the current ChargesNo property. It uses a local table,
    ''' so the loaded rsMain and the properties stay untouched; a Nothing result and an empty table
    ''' both give False.
    ''' </summary>
    Public Function IsExisting(ByVal pGradeId As Short) As Boolean
        'retrieve a record and return true or false
        Dim dChargesMaster As dChargesMaster
        Dim rsMain As DataTable
        Try
            dChargesMaster = New dChargesMaster
            rsMain = dChargesMaster.GetRecord(ChargesNo)
            If rsMain Is Nothing Then
                IsExisting = False
                Exit Function
            End If
            If rsMain.Rows.Count = 0 Then
                IsExisting = False
            Else : IsExisting = True
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "IsExisting", gModuleName)

        Finally

            dChargesMaster = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Checks only ChargesNo and Description, adding a message to ErrorStr for each failure after
    ''' clearing it on entry. For example ChargesNo 0 with Description "  " yields both messages and
    ''' False, while ChargesNo 3 with "Ledger fee" yields True and an empty ErrorStr.
    ''' </summary>
    Public Function IsValid() As Boolean
        ''This function checks the validity of data for every field.
        Dim bRetVal As Boolean
        bRetVal = True
        ErrorStr = ""
        Try
            If ChargesNo <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0212") ' Charges no Can't be less then or equal to zero 
                bRetVal = False
            End If
            ' Trim catches whitespace-only text that IsNullOrEmpty lets through, and OrElse keeps
            ' Trim from running on Nothing.
            If String.IsNullOrEmpty(Description) OrElse Description.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0213") ' Charges description Can't be Empty 
                bRetVal = False
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "IsValid", gModuleName)

        End Try
        Return bRetVal
    End Function


    ''' <summary>
    ''' pDisplayChargesNo is forwarded unchanged, and the returned table is not kept in rsMain.
    ''' </summary>
    Public Function GetList(Optional ByVal pDisplayChargesNo As Boolean = False) As DataTable
        Dim dChargesMaster As dChargesMaster
        Try
            dChargesMaster = New dChargesMaster
            GetList = dChargesMaster.GetList(pDisplayChargesNo)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName)

        Finally

            dChargesMaster = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns dChargesMaster.AutoNo as given, with no adjustment or check against the current
    ''' ChargesNo.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim dChargesMaster As dChargesMaster
        Try
            dChargesMaster = New dChargesMaster
            AutoNo = dChargesMaster.AutoNo()

        Catch ex As Exception

            Throw LANVOVEXError(ex, "AutoNo", gModuleName)

        Finally

            dChargesMaster = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Authorises a stored record: reloads it with GetRecord, marks it authorised by pnSpr, sets
    ''' Status to 1 for Pass or 9 for Reject, and saves through the update path so each changed
    ''' field gets a history entry. Returns False when the record is missing, when the save fails,
    ''' or when pntPassReject is neither Pass nor Reject, in which case nothing is saved.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pnChargesNo As Short, ByVal pntPassReject As EnumClass.TransactionPassRejectEnum) As Boolean
        '///Pass Reject will do different function for ChargesMaster depending on selection
        '1 for Pass
        '2 for Reject

        Dim dtmWorkingDate As Object
        Dim bRetVal As Boolean

        Try
            dtmWorkingDate = gWorkingDateOfHO()
            bRetVal = False
            ' Reloading discards any property values not yet saved, so only IsAuthorised,
            ' Supervisor and Status can differ from the stored row. For example a record stored
            ' with IsAuthorised 0, supervisor 0 and Status 0 and passed by supervisor 12 produces
            ' three history entries.
            If GetRecord(pnChargesNo) = True Then
                'success in retrieving current record
                'set supervisor and Change History objects
                IsAuthorised = 1
                Supervisor = pnSpr

                If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    Status = 1
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                        bRetVal = True
                    End If
                ElseIf pntPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                    Status = 9
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                        bRetVal = True
                    End If
                End If
            End If

            Return bRetVal

        Catch ex As Exception

            Throw LANVOVEXError(ex, "PassReject", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' The returned table comes straight from the data layer and is not kept in rsMain.
    ''' </summary>
    Public Function GetUnAuthorisedList() As DataTable
        Dim dChargesMaster As dChargesMaster
        Try
            dChargesMaster = New dChargesMaster
            GetUnAuthorisedList = dChargesMaster.GetUnAuthorisedList()

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)

        Finally

            dChargesMaster = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Forwards pGroupId to dChargesMaster.GetListForGroup and returns its table unchanged.
    ''' </summary>
    Public Function GetListForGroup(ByVal pGroupId As Short) As DataTable

        Try
            Dim objChargesMaster As New dChargesMaster
            GetListForGroup = objChargesMaster.GetListForGroup(pGroupId)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetListForGroup", gModuleName)

        End Try
    End Function
    ''' <summary>
    ''' Compares each column of row 0, which still holds the values GetRecord loaded, with the
    ''' matching property, and writes one bChangeHistory entry for each difference. All entries from
    ''' one run share one batch ID.
    ''' </summary>
    Private Sub RecordChanges()
        Dim dtmWorkingDate As Object
        Dim objChangeHistory As bChangeHistory

        Dim pnOldregLedgerNo As Short
        Dim pstrOldDescription As String
        Dim pstrOldIsPeriodical As String
        Dim pnOldCorrectionNotAllowed As Short
        Dim pnOldgroupCode As Short
        Dim pnOldSupervisor As Integer
        Dim pnOldOperator As Integer

        Dim pbytOldIsAuthorised As Byte
        Dim pdtmOldAuthorisationDate As Object
        Dim pbytOldStatus As Byte
        Dim pbytOldIsApplicable As Byte
        Dim pnOldFreeMonthsForChg As Short

        ' 9999 is passed both to FetchWorkingDate and as the business-date argument of every
        ' AddChanges call here, matching the value ADDChangeHistory receives on insert.
        Dim pnBusinessDate As Short = 9999

        Try

            dtmWorkingDate = FetchWorkingDate(pnBusinessDate)

            'Get the batch id ----For Correction Module
            iBatchID = GetCorrectionBatchID()

            With rsMain

                ' Old values use the same DBNull-to-0 or empty-string mapping as FillProperties,
                ' so an unchanged null column compares equal to its 0 or empty property.
                pnOldregLedgerNo = IIf(IsDBNull(.Rows(0).Item("ChargesNo")), 0, .Rows(0).Item("ChargesNo"))
                pstrOldDescription = IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description"))
                pstrOldIsPeriodical = IIf(IsDBNull(.Rows(0).Item("IsPeriodical")), "", .Rows(0).Item("IsPeriodical"))

                pnOldgroupCode = IIf(IsDBNull(.Rows(0).Item("GroupCode")), 0, .Rows(0).Item("GroupCode"))
                pnOldSupervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                pnOldOperator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                pbytOldIsAuthorised = IIf(IsDBNull(.Rows(0).Item("IsAuthorised")), 0, .Rows(0).Item("IsAuthorised"))
                pdtmOldAuthorisationDate = GetDateFromDB(.Rows(0).Item("AuthorisationDate"))
                pbytOldStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                pbytOldIsApplicable = IIf(IsDBNull(.Rows(0).Item("IsApplicable")), 0, .Rows(0).Item("IsApplicable"))
                pnOldFreeMonthsForChg = IIf(IsDBNull(.Rows(0).Item("FreeMonthsForChg")), 0, .Rows(0).Item("FreeMonthsForChg"))

                pnOldCorrectionNotAllowed = IIf(IsDBNull(.Rows(0).Item("CorrectionNotAllowed")), 0, .Rows(0).Item("CorrectionNotAllowed"))

            End With

            ' The batch ID stored in iBatchID was drawn before any comparison, so a run that finds
            ' no difference still uses one number.
            objChangeHistory = New bChangeHistory

            If pnOldregLedgerNo <> ChargesNo Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "ChargesNo", pnOldregLedgerNo, "Old ChargesNo : " & pnOldregLedgerNo, ChargesNo, "New ChargesNo : " & ChargesNo, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            ' For example, changing Description from "Ledger fee" to "Ledger charge" records the
            ' labels "Old Description : Ledger fee" and "New Description : Ledger charge", keyed
            ' by the current ChargesNo.
            If pstrOldDescription <> Description Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "Description", pstrOldDescription, "Old Description : " & pstrOldDescription, Description, "New Description : " & Description, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            If pstrOldIsPeriodical <> IsPeriodical Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "IsPeriodical", pstrOldIsPeriodical, "Old IsPeriodical : " & pstrOldIsPeriodical, IsPeriodical, "New IsPeriodical : " & IsPeriodical, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            If pnOldCorrectionNotAllowed <> CorrectionNotAllowed Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "CorrectionNotAllowed", pnOldCorrectionNotAllowed, "Old CorrectionNotAllowed : " & pnOldCorrectionNotAllowed, CorrectionNotAllowed, "New CorrectionNotAllowed : " & CorrectionNotAllowed, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            If pnOldgroupCode <> GroupCode Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "GroupCode", pnOldgroupCode, "Old GroupCode : " & pnOldgroupCode, GroupCode, "New GroupCode : " & GroupCode, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            If pnOldSupervisor <> Supervisor Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "Supervisor", pnOldSupervisor, "Old Supervisor : " & pnOldSupervisor, Supervisor, "New Supervisor : " & Supervisor, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            If pnOldOperator <> Operator1 Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "Operator", pnOldOperator, "Old Operator : " & pnOldOperator, Operator1, "New Operator : " & Operator1, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            If pbytOldIsAuthorised <> IsAuthorised Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "IsAuthorised", pbytOldIsAuthorised, "Old IsAuthorised : " & pbytOldIsAuthorised, IsAuthorised, "New IsAuthorised : " & IsAuthorised, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            ' The dates are compared only when both the old and new values are non-null, so
            ' setting a date for the first time or clearing it writes no history entry.
            If Not IsDateNull(pdtmOldAuthorisationDate) Then
                If Not IsDateNull(AuthorisationDate) Then
                    If pdtmOldAuthorisationDate <> AuthorisationDate Then
                        'Modify changes done so that it is backword compatible
                        'Change due to Correction Module
                        bDataChanged = True

                        objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "AuthorisationDate", pdtmOldAuthorisationDate, "Old AuthorisationDate : " & pdtmOldAuthorisationDate, AuthorisationDate, "New AuthorisationDate : " & AuthorisationDate, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

                    End If
                End If
            End If

            ' In PassReject this block records the move to Status 1 or 9.
            If pbytOldStatus <> Status Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "Status", pbytOldStatus, "Old Status : " & pbytOldStatus, Status, "New Status : " & Status, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            If pbytOldIsApplicable <> IsApplicable Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "IsApplicable", pbytOldIsApplicable, "Old IsApplicable : " & pbytOldIsApplicable, IsApplicable, "New IsApplicable : " & IsApplicable, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

            If pnOldFreeMonthsForChg <> FreeMonthsForChg Then
                'Modify changes done so that it is backword compatible
                'Change due to Correction Module
                bDataChanged = True

                objChangeHistory.AddChanges(pnBusinessDate, iBatchID, "ChargesMaster", "FreeMonthsForChg", pnOldFreeMonthsForChg, "Old FreeMonthsForChg : " & pnOldFreeMonthsForChg, FreeMonthsForChg, "New FreeMonthsForChg : " & FreeMonthsForChg, ChargesNo, 0, dtmWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, 0, 0, Nothing, Nothing)

            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Returns bRunningNumbers.NextNumber for the ChangeHistoryBatchID sequence; RecordChanges
    ''' calls it once per run, so all entries written by one save carry the same value.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim objRunningNumbers As bRunningNumbers
        objRunningNumbers = New bRunningNumbers
        Try
            GetCorrectionBatchID = objRunningNumbers.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)

        End Try
    End Function

End Class
