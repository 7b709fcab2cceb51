' Keeps one collection-agent-to-city mapping record in memory and moves it between a DataTable and
' typed properties. GetRecord loads the table from dCMSCollAgentCityMap and copies its first row
' into the fields through FillProperties. InsertUpdateRecord goes the other way: it copies the
' fields into the row through FillRs and hands the table back for saving, writing change-history
' entries first when an unauthorised record is updated. Pass and Reject reload a record, write the
' authorisation columns straight into the row and save it. Reject can also restore earlier values
' from a correction batch. The private rsMain table is the state all of these share, and every
' step works on its row 0.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bCMSCollAgentCityMap

    Inherits BusinessCommon

#Region "Constants"
    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name in every handler.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCMSCollAgentMast"
#End Region

#Region "Class Variables"
    ''' <summary>
    ''' Backing fields for the public properties. FillProperties fills them from row 0, and FillRs
    ''' copies them back into it.
    ''' </summary>
    Private mvarCollectionAgentCode As Integer
    Private mvarCityCode As Integer
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarEntryNode As Integer
    ''' <summary>
    ''' Declared without a type, so this is Object and can hold Nothing, DBNull or a date. FillRs
    ''' only stores it when IsDate accepts it. The same holds for mvarAuthoTime and mvarWorkingDate.
    ''' </summary>
    Private mvarEntryTime
    Private mvarAuthoTime
    Private mvarAuthoNode As Integer
    Private mvarAuthorised As Integer
    Private mvarStatus As Integer
    Private mvarCorrectionOpr As Integer
    Private mvarCorrectionSpr As Integer
    ''' <summary>
    ''' WorkingDate is not read from or written to rsMain; its only use here is as the date passed
    ''' to change history in RecordChanges.
    ''' </summary>
    Private mvarWorkingDate

    ''' <summary>
    ''' Table returned by the most recent GetRecord call (or built for an insert). Only Rows(0) is
    ''' ever read or written.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Set by Pass and Reject when they return False without throwing. Each message ends with a "|"
    ''' separator.
    ''' </summary>
    Public strError As String
#End Region

#Region "Properties"

    Public Property CollectionAgentCode() As Integer
        Get
            CollectionAgentCode = mvarCollectionAgentCode
        End Get
        Set(ByVal value As Integer)
            mvarCollectionAgentCode = value
        End Set
    End Property

    Public Property CityCode() As Integer
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal value As Integer)
            mvarCityCode = value
        End Set
    End Property

    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property EntryTime()
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal value)
            mvarEntryTime = value
        End Set
    End Property

    Public Property AuthoTime()
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal value)
            mvarAuthoTime = value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal value As Integer)
            mvarAuthoNode = value
        End Set
    End Property

    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Integer)
            mvarAuthorised = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Public Property CorrectionOpr() As Integer
        Get
            CorrectionOpr = mvarCorrectionOpr
        End Get
        Set(ByVal value As Integer)
            mvarCorrectionOpr = value
        End Set
    End Property

    Public Property CorrectionSpr() As Integer
        Get
            CorrectionSpr = mvarCorrectionSpr
        End Get
        Set(ByVal value As Integer)
            mvarCorrectionSpr = value
        End Set
    End Property

    Public Property WorkingDate()
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal value)
            mvarWorkingDate = value
        End Set
    End Property

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Needs rsMain to hold at least one row; on an empty table, Rows(0) throws and the error is
    ''' rethrown wrapped. A DBNull integer column becomes 0, and a DBNull time becomes Nothing. For
    ''' example, a stored Operator of DBNull leaves OperatorId = 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.CollectionAgentCode = CInt(IIf(IsDBNull(.Rows(0)("CollectionAgentCode")), 0, .Rows(0)("CollectionAgentCode")))
                Me.CityCode = CInt(IIf(IsDBNull(.Rows(0)("CityCode")), 0, .Rows(0)("CityCode")))
                ' The column is named Operator, but the value goes into the OperatorId property.
                Me.OperatorId = CInt(IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator")))
                Me.Supervisor = CInt(IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor")))
                Me.EntryNode = CInt(IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode")))
                Me.EntryTime = IIf(IsDBNull(.Rows(0)("EntryTime")), Nothing, .Rows(0)("EntryTime"))
                Me.AuthoNode = CInt(IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode")))
                Me.AuthoTime = IIf(IsDBNull(.Rows(0)("AuthoTime")), Nothing, .Rows(0)("AuthoTime"))
                Me.Authorised = CInt(IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised")))
                Me.Status = CInt(IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status")))
                Me.CorrectionOpr = CInt(IIf(IsDBNull(.Rows(0)("CorrectionOpr")), 0, .Rows(0)("CorrectionOpr")))
                Me.CorrectionSpr = CInt(IIf(IsDBNull(.Rows(0)("CorrectionSpr")), 0, .Rows(0)("CorrectionSpr")))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties. Integer properties are written as they are, so a zero is stored
    ''' as 0 and never as DBNull. EntryNode, AuthoNode and the correction fields are written here as
    ''' well.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("CollectionAgentCode") = IIf(CollectionAgentCode = 0, 0, CollectionAgentCode)

                .Rows(0)("CityCode") = IIf(CityCode = 0, 0, CityCode)

                .Rows(0)("Operator") = IIf(OperatorId = 0, 0, OperatorId)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, 0, Supervisor)

                .Rows(0)("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
                ' Nothing, DBNull and any value IsDate rejects all become DBNull. For example,
                ' EntryTime = "abc" stores DBNull, while EntryTime = Now stores that date.
                .Rows(0)("EntryTime") = IIf(IsNothing(EntryTime), System.DBNull.Value, IIf(IsDBNull(EntryTime), System.DBNull.Value, IIf(IsDate(EntryTime), EntryTime, System.DBNull.Value)))
                .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, 0, AuthoNode)
                .Rows(0)("AuthoTime") = IIf(IsNothing(AuthoTime), System.DBNull.Value, IIf(IsDBNull(AuthoTime), System.DBNull.Value, IIf(IsDate(AuthoTime), AuthoTime, System.DBNull.Value)))

                .Rows(0)("Authorised") = IIf(Authorised = 0, 0, Authorised)
                .Rows(0)("Status") = IIf(Status = 0, 0, Status)
                .Rows(0)("CorrectionOpr") = IIf(CorrectionOpr = 0, 0, CorrectionOpr)
                .Rows(0)("CorrectionSpr") = IIf(CorrectionSpr = 0, 0, CorrectionSpr)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#End Region

#Region "Public Funstions"
    ''' <summary>
    ''' Returns True only when the call gives back a non-null table with at least one row, and only
    ''' then are the properties refreshed. On False, rsMain still holds the returned Nothing or
    ''' empty table, and the properties keep whatever values they had before.
    ''' </summary>
    Public Function GetRecord(ByVal pAgentCode As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objdCMSCollAgentMast As dCMSCollAgentCityMap

        Try
            objdCMSCollAgentMast = New dCMSCollAgentCityMap
            objdCMSCollAgentMast = New dCMSCollAgentCityMap
            rsMain = objdCMSCollAgentMast.GetRecord(pAgentCode, Nothing)

            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            objdCMSCollAgentMast = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Passes the call straight through. Return has already evaluated dtList before Finally clears
    ''' the local, so the caller still receives the table.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objdCMSCollAgentCityMap As dCMSCollAgentCityMap
        Dim dtList As New DataTable


        Try
            objdCMSCollAgentCityMap = New dCMSCollAgentCityMap
            dtList = objdCMSCollAgentCityMap.GetList

            Return dtList

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dtList = Nothing
            objdCMSCollAgentCityMap = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves the property values through dCMSCollAgentCityMap.InsertUpdateRecord and returns that
    ''' call's result. Any failure along the way is rethrown wrapped.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objdCMSCollAgentCityMapInsertUpdate As New dCMSCollAgentCityMap

        Try
            objdCMSCollAgentCityMapInsertUpdate = New dCMSCollAgentCityMap

            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable()
                End If
            End If
            ' For an insert, GetRecord(0, Nothing) replaces rsMain with the table returned for
            ' agent code 0, and a blank row is then appended to it.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0, Nothing)
                Dim objDataRow As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(objDataRow)

            End If

            ' This runs before FillRs, so row 0 still holds the stored values that RecordChanges
            ' compares against the new property values. History is written only while the record
            ' is unauthorised (Authorised = 0).
            If UpdateMode = DataUpdateEnum.Update Then
                If Me.Authorised = 0 Then
                    RecordChanges(UpdateMode)
                End If
            End If
            ' After the table is saved, FillProperties reads row 0 back into the properties.
            FillRs()
            InsertUpdateRecord = objdCMSCollAgentCityMapInsertUpdate.InsertUpdateRecord(rsMain)
            FillProperties()
            objdCMSCollAgentCityMapInsertUpdate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever GetAutoNo gives back. Any error is rethrown wrapped.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim objdCMSCollAgentCityMap As New dCMSCollAgentCityMap
        Try

            AutoNo = objdCMSCollAgentCityMap.GetAutoNo()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            objdCMSCollAgentCityMap = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns True without writing anything for an insert. Otherwise it takes one new
    ''' ChangeHistoryBatchID number and files every entry from this call under it.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objChangeHistory As New bChangeHistory
        Dim lTN As Integer

        Try
            RecordChanges = False
            If UpdateMode = DataUpdateEnum.Insert Then
                RecordChanges = True
                Exit Function
            End If

            If objChangeHistory Is Nothing Then objChangeHistory = New bChangeHistory
            ' --- Take new Transaction Number
            With New bRunningNumbers
                ' lTN is the batch number shared by the CollectionAgentCode entry and the CityCode
                ' entry, when there is one.
                lTN = .NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End With
            With rsMain
                ' The CollectionAgentCode entry is written on every update, whether or not the
                ' code changed. A stored DBNull is passed as an empty old value, and WorkingDate,
                ' CorrectionOpr and the agent code go with it.
                objChangeHistory.AddChanges(0, lTN, "CMSCollAgentCityMap", "CollectionAgentCode",
                                IIf(IsDBNull(.Rows(0)("CollectionAgentCode")), "", .Rows(0)("CollectionAgentCode")),
                                "Old Residence CollectionAgentCode:" & IIf(IsDBNull(.Rows(0)("CollectionAgentCode")), "", .Rows(0)("CollectionAgentCode")),
                                CollectionAgentCode,
                                "New Residence CollectionAgentCode:" & CollectionAgentCode, CollectionAgentCode, 0, Me.WorkingDate, Me.CorrectionOpr, 0, 0, 0, System.DBNull.Value, Me.CollectionAgentCode)
                RecordChanges = True
                ' A stored DBNull counts as 0. For example, a stored value of 5 with CityCode = 7
                ' adds an entry with old value "5" and new value 7, but a stored DBNull with
                ' CityCode = 0 adds nothing.
                If IIf(IsDBNull(.Rows(0)("CityCode")), 0, .Rows(0)("CityCode")) <> CityCode Then
                    ' An error while adding the CityCode entry is passed on, so the save does
                    ' not go ahead without it.
                    Try
                        objChangeHistory.AddChanges(0, lTN, "CMSCollAgentCityMap", "CityCode",
                                        IIf(IsDBNull(.Rows(0)("CityCode")), "", .Rows(0)("CityCode")),
                                        "Old Residence CityCode:" & IIf(IsDBNull(.Rows(0)("CityCode")), "", .Rows(0)("CityCode")),
                                        CityCode,
                                        "New Residence CityCode:" & CityCode, CityCode, 0, Me.WorkingDate, Me.CorrectionOpr, 0, 0, 0, System.DBNull.Value, Me.CollectionAgentCode)
                        RecordChanges = True
                    Catch
                        Throw
                    End Try
                End If


            End With 'rsMain
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            objChangeHistory = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Passes the branch and supervisor through unchanged; when pSpr is left out, 0 is sent.
    ''' </summary>
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objdCMSCollAgentCityMap As dCMSCollAgentCityMap
        Dim dtList As New DataTable


        Try
            objdCMSCollAgentCityMap = New dCMSCollAgentCityMap
            dtList = objdCMSCollAgentCityMap.GetListAuthorised(pBranchCode, pSpr)

            Return dtList

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName)
        Finally
            dtList = Nothing
            objdCMSCollAgentCityMap = Nothing
        End Try

    End Function


    ''' <summary>
    ''' GetRecord refreshes the properties first, so OperatorId is the stored entry operator. The
    ''' changes go straight into rsMain rather than through FillRs, and False is returned with
    ''' strError set when the record is missing or the save fails.
    ''' </summary>
    Public Function Pass(ByVal pAgent As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer, ByVal pCorr As Integer) As Boolean
        Dim objdChangeHistory As New dChangeHistory
        Dim objdCMSCollAgentMast As New dCMSCollAgentCityMap


        Try
            If GetRecord(pAgent) = True Then

                rsMain.Rows(0)("Supervisor") = pSpr
                ' When pSpr equals the entry operator, the method returns False without saving,
                ' though the Supervisor column in rsMain has already been changed.
                If rsMain.Rows(0)("Supervisor") = Me.OperatorId Then
                    strError = "Entry Operator and Authoriser can not be same|"
                    Exit Function
                End If
                rsMain.Rows(0)("Authorised") = 1
                rsMain.Rows(0)("AuthoTime") = Now
                rsMain.Rows(0)("AuthoNode") = pTerminal
                ' A pass leaves Authorised = 1 and Status = 0. The correction batch, when pCorr is
                ' not 0, is updated before the record is saved.
                rsMain.Rows(0)("Status") = 0
                If pCorr <> 0 Then
                    objdChangeHistory.UpdateCorrectionBatch(pCorr, 0, pSpr, "", False)
                End If

                If objdCMSCollAgentMast.InsertUpdateRecord(rsMain) = True Then
                    Pass = True
                    Exit Function
                Else
                    strError = "Error While Passing The Record|"
                    Exit Function
                End If
            Else
                strError = "Record Not Found|"
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Follows Pass step by step but marks the record rejected. The strError text comes from the
    ''' CommonResource messages.
    ''' </summary>
    Public Function Reject(ByVal pAgent As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer, ByVal pCorr As Integer) As Boolean
        Dim objdChangeHistory As New dChangeHistory
        Dim objdCMSCollAgentMast As New dCMSCollAgentCityMap


        Try
            If GetRecord(pAgent) = True Then

                rsMain.Rows(0)("Supervisor") = pSpr
                If rsMain.Rows(0)("Supervisor") = OperatorId Then
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") & "|"
                    Exit Function
                End If
                rsMain.Rows(0)("Authorised") = 1
                rsMain.Rows(0)("AuthoTime") = Now
                rsMain.Rows(0)("AuthoNode") = pTerminal
                ' Without a correction batch the record is saved with Status 9. For example, pCorr
                ' = 12 instead resets Status to 0, restores the old values from batch 12 and then
                ' updates that batch.
                rsMain.Rows(0)("Status") = 9
                If pCorr <> 0 Then
                    rsMain.Rows(0)("Status") = 0
                    ReverseOldAgentValues(pCorr, 0, pAgent, pSpr)
                    objdChangeHistory.UpdateCorrectionBatch(pCorr, 0, pSpr, "", False)
                End If

                If objdCMSCollAgentMast.InsertUpdateRecord(rsMain) = True Then
                    Reject = True
                    Exit Function
                Else
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0027") & "|"
                    Exit Function
                End If
            Else
                strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Restores the pre-correction values from change history into row 0. Each matching entry is
    ''' saved as soon as it is restored. Because Reject has already set the authorisation columns in
    ''' rsMain, each of these saves stores them too. The method returns True unless it throws.
    ''' </summary>
    Private Function ReverseOldAgentValues(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pAcno As Integer, ByVal pSpr As Integer) As Boolean
        Dim objdChangeHistory As dChangeHistory
        Dim dt As DataTable
        Dim dtRow As DataRow
        Dim pField As Short
        Dim pTableCode As Short
        Dim objCMSCollAgentMast As New dCMSCollAgentCityMap

        Try
            ReverseOldAgentValues = True
            objdChangeHistory = New dChangeHistory
            pTableCode = objdChangeHistory.GetTableCode("CMSCollAgentCityMap")
            ' The table code looked up for "CMSCollAgentCityMap" limits the list to this table's
            ' entries, and pAcno is the agent code.
            dt = objdChangeHistory.GetListByBatchId(pBatchNo, pBranchId, pAcno, , pTableCode)

            If dt.Rows.Count > 0 Then
                For Each dtRow In dt.Rows
                    For pField = 0 To rsMain.Columns.Count - 1
                        ' FieldCode is matched against column positions. For example, an entry
                        ' with FieldCode 1 and OldValue 5 sets the column at index 1 to 5.
                        If pField = dtRow("FieldCode") Then
                            rsMain.Rows(0)(pField) = dtRow("OldValue")
                            objCMSCollAgentMast.InsertUpdateRecord(rsMain)
                        End If

                    Next
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldAgentValues", gModuleName)
        Finally
            objdChangeHistory = Nothing
            dt = Nothing
        End Try
    End Function
#End Region

End Class
