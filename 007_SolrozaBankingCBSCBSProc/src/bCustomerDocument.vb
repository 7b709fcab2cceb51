' Holds one customer-document record as properties and moves it between those properties and the
' DataTable rsMain, which the data layer (dCustomerDocument) fills and saves. GetRecord loads the
' table and copies row 0 into the properties through FillProperties. InsertUpdateRecord goes the
' other way: FillRs writes the properties into rsMain, the table goes to the data layer, and the
' properties are then reloaded from row 0. In update mode, RecordChanges must run while row 0
' still holds the stored values, because it logs every field that differs from the new property
' values. That is why it is called before FillRs overwrites the row. An insert instead writes a
' single change-history entry for the new code.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCustomerDocument
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerDocument"


    ''' <summary>
    ''' Set from the Code column by FillProperties and exposed as TrnCode. FillRs never writes a
    ''' Code column, so on both insert and update the key in the row is whatever the data layer puts
    ''' there.
    ''' </summary>
    Private mvarCode As Int32
    Private mvarDocumentName As String
    Private mvarSupervisor As Int32
    Private mvarOperator As Int32
    ''' <summary>
    ''' Typed Object so it can hold either a date or DBNull.Value. FillProperties stores DBNull when
    ''' CustDate is null, and RecordChanges substitutes DBNull when IsDateNull flags the value.
    ''' </summary>
    Private mvarValueDate As Object
    ''' <summary>
    ''' The Int16 fields get column values by late-bound conversion under Option Strict Off. A
    ''' stored value outside the Int16 range therefore raises an overflow inside FillProperties, and
    ''' that overflow is rethrown wrapped.
    ''' </summary>
    Private mvarIndividual As Int16
    Private mvarNonResidentCitizen As Int16
    Private mvarBusinessHouse As Int16
    Private mvarTrust As Int16
    Private mvarHighNetWorthIndividual As Int16
    Private mvarStatus As Int32
    Private mvarCountry As Int16
    Private mvarSociety As Int16
    Private mvarDocumentCategory As Int16
    Private mvarCustomerTypeList As String

    ''' <summary>
    ''' One number is drawn per RecordChanges call and passed to every change entry that call
    ''' writes, so all fields edited in one save share the same batch.
    ''' </summary>
    Private iBatchID As Int32
    ''' <summary>
    ''' Set True by RecordChanges as soon as any compared field differs from the stored row.
    ''' </summary>
    Private bDataChanged As Boolean

    ''' <summary>
    ''' Caller-supplied audit context passed into every change-history entry. When
    ''' CorrectedBranchCode is 0, InsertUpdateRecord and RecordChanges overwrite the public field
    ''' itself with 9999.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer


    ''' <summary>
    ''' Shared by every method, and only row 0 is ever read or edited. After GetRecord in update
    ''' mode, row 0 holds the stored values until FillRs overwrites them.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property TrnCode() As Int32
        Get
            TrnCode = mvarCode
        End Get
        Set(ByVal Value As Int32)
            mvarCode = Value
        End Set
    End Property
    Public Property DocumentName() As String
        Get
            DocumentName = mvarDocumentName
        End Get
        Set(ByVal Value As String)
            mvarDocumentName = Value
        End Set
    End Property
    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property OperatorId() As Int32
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property
    Public Property ValueDate() As Object
        Get
            ValueDate = mvarValueDate
        End Get
        Set(ByVal Value As Object)
            mvarValueDate = Value
        End Set
    End Property
    Public Property Individual() As Int16
        Get
            Individual = mvarIndividual
        End Get
        Set(ByVal Value As Int16)
            mvarIndividual = Value
        End Set
    End Property
    Public Property NonResidentCitizen() As Int16
        Get
            NonResidentCitizen = mvarNonResidentCitizen
        End Get
        Set(ByVal Value As Int16)
            mvarNonResidentCitizen = Value
        End Set
    End Property
    Public Property BusinessHouse() As Int16
        Get
            BusinessHouse = mvarBusinessHouse
        End Get
        Set(ByVal Value As Int16)
            mvarBusinessHouse = Value
        End Set
    End Property
    Public Property Trust() As Int16
        Get
            Trust = mvarTrust
        End Get
        Set(ByVal Value As Int16)
            mvarTrust = Value
        End Set
    End Property
    Public Property HighNetWorthIndividual() As Int16
        Get
            HighNetWorthIndividual = mvarHighNetWorthIndividual
        End Get
        Set(ByVal Value As Int16)
            mvarHighNetWorthIndividual = Value
        End Set
    End Property
    Public Property Status() As Int32
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int32)
            mvarStatus = Value
        End Set
    End Property
    Public Property Country() As Int16
        Get
            Country = mvarCountry
        End Get
        Set(ByVal Value As Int16)
            mvarCountry = Value
        End Set
    End Property
    Public Property Society() As Int16
        Get
            Society = mvarSociety
        End Get
        Set(ByVal Value As Int16)
            mvarSociety = Value
        End Set
    End Property
    Public Property DocumentCategory() As Int16
        Get
            DocumentCategory = mvarDocumentCategory
        End Get
        Set(ByVal Value As Int16)
            mvarDocumentCategory = Value
        End Set
    End Property
    Public Property CustomerTypeList() As String
        Get
            CustomerTypeList = mvarCustomerTypeList
        End Get
        Set(ByVal Value As String)
            mvarCustomerTypeList = Value
        End Set
    End Property
    ''' <summary>
    ''' Requires at least one row. Rows(0) throws on an empty table, and that error is wrapped and
    ''' rethrown, so GetRecord checks the row count first. Nulls become 0 or an empty string, except
    ''' CustDate, which stays DBNull so an unset date is not turned into a real one.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If Not rsMain Is Nothing Then
                With rsMain.Rows(0)
                    Try
                        mvarCode = IIf(IsDBNull(!Code), 0, !Code)
                        DocumentName = IIf(IsDBNull(!DocumentName), "", !DocumentName)
                        OperatorId = IIf(IsDBNull(!Operator), 0, !Operator)
                        Supervisor = IIf(IsDBNull(!Supervisor), 0, !Supervisor)
                        ValueDate = IIf(IsDBNull(!CustDate), DBNull.Value, !CustDate)
                        Individual = IIf(IsDBNull(!Individual), 0, !Individual)
                        NonResidentCitizen = IIf(IsDBNull(!NonResidentCitizen), 0, !NonResidentCitizen)
                        BusinessHouse = IIf(IsDBNull(!BusinessHouse), 0, !BusinessHouse)
                        Trust = IIf(IsDBNull(!Trust), 0, !Trust)
                        HighNetWorthIndividual = IIf(IsDBNull(!HighNetWorthIndividual), 0, !HighNetWorthIndividual)
                        Status = IIf(IsDBNull(!Status), 0, !Status)
                        Country = IIf(IsDBNull(!Country), 0, !Country)
                        Society = IIf(IsDBNull(!Society), 0, !Society)
                        DocumentCategory = IIf(IsDBNull(!DocumentCategory), 0, !DocumentCategory)
                        CustomerTypeList = IIf(IsDBNull(!CustomerTypeList), "", !CustomerTypeList)

                    Catch ex As Exception
                        Throw LANVOVEXError(ex, "FillProperties", gModuleName)

                    End Try
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Insert builds a fresh row and appends it. Update edits row 0 in place, so the edit is lost
    ''' if rsMain was not loaded beforehand. Both branches write the same thirteen columns, so a new
    ''' column has to be added to both.
    ''' </summary>
    Private Sub FillRs(ByRef UpdateMode As DataUpdateEnum)

        Try
            If Not rsMain Is Nothing Then
                Dim dr As DataRow
                Try
                    If UpdateMode = DataUpdateEnum.Insert Then
                        dr = rsMain.NewRow
                        dr("DocumentName") = DocumentName
                        dr("Operator") = OperatorId
                        dr("Supervisor") = Supervisor
                        ' Any value that IsDateNull rejects is stored as DBNull, so an empty or
                        ' placeholder date never reaches the column as a date.
                        dr("CustDate") = IIf(IsDateNull(ValueDate), DBNull.Value, ValueDate)
                        dr("Individual") = Individual
                        dr("NonResidentCitizen") = NonResidentCitizen
                        dr("BusinessHouse") = BusinessHouse
                        dr("Trust") = Trust
                        dr("HighNetWorthIndividual") = HighNetWorthIndividual
                        dr("Status") = Status
                        dr("Country") = Country
                        dr("Society") = Society
                        dr("DocumentCategory") = DocumentCategory
                        dr("CustomerTypeList") = CustomerTypeList

                        rsMain.Rows.Add(dr)
                    Else
                        ' Editing the row in place replaces the old values, so RecordChanges can
                        ' no longer see them after this point.
                        dr = rsMain.Rows(0)
                        dr("DocumentName") = DocumentName
                        dr("Operator") = OperatorId
                        dr("Supervisor") = Supervisor
                        dr("CustDate") = IIf(IsDateNull(ValueDate), DBNull.Value, ValueDate)
                        dr("Individual") = Individual
                        dr("NonResidentCitizen") = NonResidentCitizen
                        dr("BusinessHouse") = BusinessHouse
                        dr("Trust") = Trust
                        dr("HighNetWorthIndividual") = HighNetWorthIndividual
                        dr("Status") = Status
                        dr("Country") = Country
                        dr("Society") = Society
                        dr("DocumentCategory") = DocumentCategory
                        dr("CustomerTypeList") = CustomerTypeList

                    End If
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillRs", gModuleName)

                End Try
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FilleRS", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer returns a table with at least one row; the properties
    ''' are filled in that case. Otherwise the properties keep their earlier values and False is
    ''' returned. The dt argument is not used, and Nothing is always passed on.
    ''' </summary>
    Public Function GetRecord(ByVal Code As Int16, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim oCustomerDocument As New dCustomerDocument
            oCustomerDocument = New dCustomerDocument
            ' rsMain is replaced unconditionally, even by Nothing or an empty table. If it becomes
            ' Nothing, a later FillRs silently does nothing.
            rsMain = oCustomerDocument.GetRecord(Code, Nothing)
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

            oCustomerDocument = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's result. For Update, GetRecord must already have loaded the record,
    ''' because RecordChanges and FillRs both work on row 0 of rsMain.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim ADORsOfficeUpdate As Boolean
        Dim oCustomerDocument As New dCustomerDocument

        Try
            oCustomerDocument = New dCustomerDocument

            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain from the data layer with code 0, and FillRs then appends the new
                ' row to that table. If a row comes back for code 0, FillProperties copies it over
                ' the current property values before FillRs reads them.
                GetRecord(0, Nothing)
            End If

            If UpdateMode = DataUpdateEnum.Update Then
                ' Has to come before FillRs: once FillRs has run, row 0 already holds the new
                ' values and no difference would be found.
                RecordChanges()
            End If

            FillRs(UpdateMode)
            ' The whole table, including the newly added or edited row, is handed to the data
            ' layer in one call.
            ADORsOfficeUpdate = oCustomerDocument.InsertUpdateRecord(rsMain)
            ' Reads row 0 back so that TrnCode and the other properties show what the data layer
            ' left in the table after saving. The insert history entry below depends on this
            ' refreshed TrnCode.
            FillProperties()


            If UpdateMode = DataUpdateEnum.Insert Then
                ' A zero branch defaults to 9999 here, the same way RecordChanges defaults it, and
                ' the field keeps that value for later calls.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ADDChangeHistory(CorrectedBranchCode, "CustomerDocument", "Code", CStr(TrnCode), "New Code " & CStr(TrnCode), TrnCode, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, TrnCode, 0, Nothing, Nothing, 0)
            End If

            oCustomerDocument = Nothing

            InsertUpdateRecord = ADORsOfficeUpdate

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Compares each stored column in row 0 with the matching property and writes one change entry
    ''' (old value, new value, working date, batch) for each difference. Needs a loaded row 0; on an
    ''' empty or missing table, the first Rows(0) access throws and is rethrown wrapped. A batch
    ''' number is used up even when nothing differs.
    ''' </summary>
    Public Sub RecordChanges()

        Try
            Dim dtWorkingDate As Object
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            ' The working date of the branch, after the 9999 default is applied, is stored on
            ' every entry in this batch.
            dtWorkingDate = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = (New bRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            Dim cChanges As New bChangeHistory

            ' Both sides are trimmed, and appending "" turns a Nothing property into an empty
            ' string. For example, stored "Passport " against new "Passport" logs nothing, and a
            ' DBNull column against a Nothing property also compares equal.
            If rsMain.Rows(0)("DocumentName").ToString.Trim <> CStr(DocumentName & "").Trim Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "DocumentName", CStr(rsMain.Rows(0)("DocumentName").ToString.Trim), "Old DocumentName : " & CStr(rsMain.Rows(0)("DocumentName").ToString.Trim), CStr(DocumentName & "").Trim, "New DocumentName: " & CStr(DocumentName & "").Trim, TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            ' Numeric columns are read through GetIntegerValue or GetShortValue before they are
            ' compared with the property. The logged old value is the converted one, not the raw
            ' column content.
            If GetIntegerValue(rsMain.Rows(0)("Operator")) <> OperatorId Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "Operator", CStr(GetIntegerValue(rsMain.Rows(0)("Operator"))), "Old Operator : " & CStr(GetIntegerValue(rsMain.Rows(0)("Operator"))), CStr(OperatorId), "New Operator: " & CStr(OperatorId), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0)("Supervisor")) <> Supervisor Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "Supervisor", CStr(GetIntegerValue(rsMain.Rows(0)("Supervisor"))), "Old Supervisor : " & CStr(GetIntegerValue(rsMain.Rows(0)("Supervisor"))), CStr(Supervisor), "New Supervisor: " & CStr(Supervisor), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            ' Only when both dates are present are they compared as dates, so two different
            ' formats of the same date log nothing.
            If Not IsDateNull(rsMain.Rows(0)("CustDate")) AndAlso Not IsDateNull(ValueDate) Then
                If CDate((rsMain.Rows(0)("CustDate"))) <> CDate(ValueDate) Then
                    bDataChanged = True
                    cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "CustDate", CStr(((rsMain.Rows(0)("CustDate")))), "Old CustDate : " & rsMain.Rows(0)("CustDate"), CStr(ValueDate), "New CustDate : " & ValueDate, TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
                End If
            Else
                ' Otherwise an empty ValueDate is first normalised to DBNull.Value, and this
                ' changes the property itself. Equals then reports no change when both sides are
                ' null. A stored null with a new date set, or the reverse, logs one entry in which
                ' the null side appears as an empty string.
                If IsDateNull(ValueDate) = True Then ValueDate = DBNull.Value
                If rsMain.Rows(0)("CustDate").Equals(ValueDate) = False Then
                    bDataChanged = True
                    cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "CustDate", CStr(rsMain.Rows(0)("CustDate").ToString), "Old CustDate : " & CStr(rsMain.Rows(0)("CustDate").ToString), CStr(ValueDate.ToString), "New CustDate : " & CStr(ValueDate.ToString), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
                End If
            End If
            ' The Int16 flags compare the same way as the Int32 columns above, but through
            ' GetShortValue.
            If GetShortValue(rsMain.Rows(0)("Individual")) <> Individual Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "Individual", CStr(GetShortValue(rsMain.Rows(0)("Individual"))), "Old Individual : " & CStr(GetShortValue(rsMain.Rows(0)("Individual"))), CStr(Individual), "New Individual: " & CStr(Individual), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("NonResidentCitizen")) <> NonResidentCitizen Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "NonResidentCitizen", CStr(GetShortValue(rsMain.Rows(0)("NonResidentCitizen"))), "Old NonResidentCitizen : " & CStr(GetShortValue(rsMain.Rows(0)("NonResidentCitizen"))), CStr(NonResidentCitizen), "New NonResidentCitizen: " & CStr(NonResidentCitizen), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("BusinessHouse")) <> BusinessHouse Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "BusinessHouse", CStr(GetShortValue(rsMain.Rows(0)("BusinessHouse"))), "Old BusinessHouse : " & CStr(GetShortValue(rsMain.Rows(0)("BusinessHouse"))), CStr(BusinessHouse), "New BusinessHouse: " & CStr(BusinessHouse), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("Trust")) <> Trust Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "Trust", CStr(GetShortValue(rsMain.Rows(0)("Trust"))), "Old Trust : " & CStr(GetShortValue(rsMain.Rows(0)("Trust"))), CStr(Trust), "New Trust: " & CStr(Trust), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("HighNetWorthIndividual")) <> HighNetWorthIndividual Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "HighNetWorthIndividual", CStr(GetShortValue(rsMain.Rows(0)("HighNetWorthIndividual"))), "Old HighNetWorthIndividual : " & CStr(GetShortValue(rsMain.Rows(0)("HighNetWorthIndividual"))), CStr(HighNetWorthIndividual), "New HighNetWorthIndividual: " & CStr(HighNetWorthIndividual), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0)("Status")) <> Status Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "Status", CStr(GetIntegerValue(rsMain.Rows(0)("Status"))), "Old Status : " & CStr(GetIntegerValue(rsMain.Rows(0)("Status"))), CStr(Status), "New Status: " & CStr(Status), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("Country")) <> Country Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "Country", CStr(GetShortValue(rsMain.Rows(0)("Country"))), "Old Country : " & CStr(GetShortValue(rsMain.Rows(0)("Country"))), CStr(Country), "New Country: " & CStr(Country), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("Society")) <> Society Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "Society", CStr(GetShortValue(rsMain.Rows(0)("Society"))), "Old Society : " & CStr(GetShortValue(rsMain.Rows(0)("Society"))), CStr(Society), "New Society: " & CStr(Society), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("DocumentCategory")) <> DocumentCategory Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "DocumentCategory", CStr(GetShortValue(rsMain.Rows(0)("DocumentCategory"))), "Old DocumentCategory : " & CStr(GetShortValue(rsMain.Rows(0)("DocumentCategory"))), CStr(DocumentCategory), "New DocumentCategory: " & CStr(DocumentCategory), TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
            ' Uses the same trimmed, Nothing-safe comparison as DocumentName, so only a difference
            ' in content, not in surrounding spaces, creates an entry.
            If rsMain.Rows(0)("CustomerTypeList").ToString.Trim <> CStr(CustomerTypeList & "").Trim Then
                bDataChanged = True
                cChanges.AddChanges(CorrectedBranchCode, iBatchID, "CustomerDocument", "CustomerTypeList", CStr(rsMain.Rows(0)("CustomerTypeList").ToString.Trim), "Old CustomerTypeList : " & CStr(rsMain.Rows(0)("CustomerTypeList").ToString.Trim), CStr(CustomerTypeList & "").Trim, "New CustomerTypeList: " & CStr(CustomerTypeList & "").Trim, TrnCode, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, TrnCode, 0, Nothing, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
