' Acts as the business layer for one government head record, sitting between callers and the
' dGovernmentHead data class. A record is loaded into rsMain, and its first row is copied into the
' properties; a save copies the properties back into that row and hands the whole table to the
' data layer. Updates must start from a table that still holds the stored values, because
' RecordChanges compares that row with the properties before FillRs overwrites it. The lookup and
' list methods pass straight through to the data layer, and every failure is rethrown through
' LANVOVEXError with the method name and g_modName.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bGovernmentHead : Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError by every method, so wrapped errors show which class
    ''' raised them.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGovernmentHead"

    Private mvarCode As Short 'local copy
    Private mvarDescr As String 'local copy
    Private mvarDiscription As String 'local copy
    Private mvarDefaultReq As Integer 'local copy
    Private mvarDefaultSubHead As Integer 'local copy
    Private mvarPrefixCode As String 'local copy
    Private mvarRunningScrollNo As Integer 'local copy
    Private mvarIndirectInd As Integer 'local copy
    ''' <summary>
    ''' Batch number drawn once per RecordChanges call and shared by every change entry written in
    ''' that call.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges whenever a compared field differs from the stored row.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' The caller sets these three values before saving; they are passed as operator, node and
    ''' branch to the change-history calls.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Table returned by the data layer. Row 0 is the record the properties mirror; it stays
    ''' Nothing until GetRecord or InsertUpdateRecord loads it.
    ''' </summary>
    Private rsMain As DataTable

    Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    Property Discription() As String
        Get
            Return mvarDiscription
        End Get
        Set(ByVal Value As String)
            mvarDiscription = Value
        End Set
    End Property
    Property DefaultReq() As Integer
        Get
            Return mvarDefaultReq
        End Get
        Set(ByVal Value As Integer)
            mvarDefaultReq = Value
        End Set
    End Property
    Property DefaultSubHead() As Integer
        Get
            Return mvarDefaultSubHead
        End Get
        Set(ByVal Value As Integer)
            mvarDefaultSubHead = Value
        End Set
    End Property
    Property PrefixCode() As String
        Get
            Return mvarPrefixCode
        End Get
        Set(ByVal Value As String)
            mvarPrefixCode = Value
        End Set
    End Property
    Property RunningScrollNo() As Integer
        Get
            Return mvarRunningScrollNo
        End Get
        Set(ByVal Value As Integer)
            mvarRunningScrollNo = Value
        End Set
    End Property
    Property IndirectInd() As Integer
        Get
            Return mvarIndirectInd
        End Get
        Set(ByVal Value As Integer)
            mvarIndirectInd = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates a new data object on each call and returns its result for the sub head unchanged.
    ''' </summary>
    Public Function GetHeadValue(ByVal subhead As Integer) As Integer
        Try
            Dim dGovernmentHead As New Solroza.Banking.CBS.CBSData.dGovernmentHead
            GetHeadValue = dGovernmentHead.GetHeadValue(subhead)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHeadValue", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Same pass-through pattern as GetHeadValue, returning the name instead of the value.
    ''' </summary>
    Public Function GetHeadName(ByVal subhead As Integer) As String
        Try
            Dim dGovernmentHead As New Solroza.Banking.CBS.CBSData.dGovernmentHead
            GetHeadName = dGovernmentHead.GetHeadName(subhead)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHeadName", g_modName)

        End Try
    End Function


    ''' <summary>
    ''' Requires rsMain to hold at least one row, otherwise Rows(0) throws and the error is wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Dim udtMain As DataTable

        Try
            udtMain = rsMain

            ' Only the first row is read. DBNull becomes 0 or "", and a stored value that cannot
            ' convert to the property's type throws, which is rethrown through LANVOVEXError.
            Code = IIf(IsDBNull(udtMain.Rows(0)("Code")) = True, 0, udtMain.Rows(0)("Code"))
            Discription = IIf(IsDBNull(udtMain.Rows(0)("Discription")) = True, "", udtMain.Rows(0)("Discription"))
            DefaultReq = IIf(IsDBNull(udtMain.Rows(0)("DefaultReq")) = True, 0, udtMain.Rows(0)("DefaultReq"))
            DefaultSubHead = IIf(IsDBNull(udtMain.Rows(0)("DefaultSubHead")) = True, 0, udtMain.Rows(0)("DefaultSubHead"))
            PrefixCode = IIf(IsDBNull(udtMain.Rows(0)("Prefixcode")) = True, "", udtMain.Rows(0)("Prefixcode"))
            RunningScrollNo = IIf(IsDBNull(udtMain.Rows(0)("RunningScrollNo")) = True, 0, udtMain.Rows(0)("RunningScrollNo"))
            IndirectInd = IIf(IsDBNull(udtMain.Rows(0)("IndirectInd")) = True, 0, udtMain.Rows(0)("IndirectInd"))


            ' Clears only the local alias; rsMain still holds the table for the next save.
            udtMain = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try
    End Sub
    ''' <summary>
    ''' Copies the properties into row 0 of rsMain. Each IIf gives the property value in both
    ''' branches, so a Code of 0 writes 0 and a Code of 12 writes 12.
    ''' </summary>
    Private Sub FillRs()
        Dim udtMain As DataTable

        Try
            udtMain = rsMain
            udtMain.Rows(0)("Code") = IIf(Code = 0, 0, Code)
            udtMain.Rows(0)("Discription") = IIf(Discription = "", "", Discription)
            udtMain.Rows(0)("DefaultReq") = IIf(mvarDefaultReq = 0, 0, mvarDefaultReq)
            udtMain.Rows(0)("DefaultSubHead") = IIf(mvarDefaultSubHead = 0, 0, mvarDefaultSubHead)
            udtMain.Rows(0)("PrefixCode") = IIf(mvarPrefixCode = "", "", mvarPrefixCode)
            udtMain.Rows(0)("RunningScrollNo") = IIf(mvarRunningScrollNo = 0, 0, mvarRunningScrollNo)
            udtMain.Rows(0)("IndirectInd") = IIf(mvarIndirectInd = 0, 0, mvarIndirectInd)
            udtMain = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)

        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the data layer finds at least one row. On an empty table no Return runs,
    ''' so the function gives the Boolean default False and the properties keep their earlier
    ''' values.
    ''' </summary>
    Public Function GetRecord(ByVal GovtCode As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dGovernmentHead As New Solroza.Banking.CBS.CBSData.dGovernmentHead

        Try
            dGovernmentHead = New Solroza.Banking.CBS.CBSData.dGovernmentHead

            ' Pass the call to the Data component
            ' Retrieve the desired rows into 'rsMain'
            rsMain = dGovernmentHead.GetRecord(GovtCode, "", Nothing)

            ' If rsMain has any rows
            If rsMain.Rows.Count <> 0 Then
                ' Fill the class's properties
                FillProperties()
                ' Return true to indicate success
                Return True


            End If

            ' Reached only when no row was found.
            dGovernmentHead = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values. On Insert a blank row is placed first; on Update the
    ''' differences are logged first. FillRs then writes the properties, the data layer saves the
    ''' table, and FillProperties reads row 0 back. The result is the data layer's Boolean.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dGovernmentHead As New Solroza.Banking.CBS.CBSData.dGovernmentHead

        Try
            dGovernmentHead = New Solroza.Banking.CBS.CBSData.dGovernmentHead

            ' A table is loaded only when none is held, using the current Code. The data layer's
            ' result replaces rsMain, so the empty table made here does not survive that call.
            ' The properties are not refilled here, so the caller's values are kept.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                rsMain = dGovernmentHead.GetRecord(Code, "", Nothing)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                Dim udtMain As DataRow
                udtMain = rsMain.NewRow
                ' Placed at index 0 because FillRs and FillProperties only touch row 0. Existing
                ' rows move down one place.
                rsMain.Rows.InsertAt(udtMain, 0)
            End If

            If UpdateMode = DataUpdateEnum.Update Then

                ' Must run before FillRs, because afterwards row 0 already equals the properties
                ' and no difference would be seen.
                RecordChanges()
            End If
            FillRs()
            Dim blnInsertedOK As Boolean = dGovernmentHead.InsertUpdateRecord(rsMain)
            ' Reloads the properties from the saved row, so they reflect the values as stored in
            ' the table.
            Call FillProperties()
            If UpdateMode = DataUpdateEnum.Insert Then
                ' A branch code of 0 counts as unset and becomes 9999. The public field keeps 9999
                ' after the call.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ' Only inserts get this single history entry; updates were logged per field by
                ' RecordChanges.
                ADDChangeHistory(CorrectedBranchCode, "GovernmentHead", "Code", Code, "New Code " & Code, Code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Code, 0, Nothing, Nothing, 0)

            End If

            dGovernmentHead = Nothing

            InsertUpdateRecord = blnInsertedOK


            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the list options to the data layer and returns its table without changes.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As myListOptions) As DataTable
        Try
            Dim dGovernmentHead As New Solroza.Banking.CBS.CBSData.dGovernmentHead

            dGovernmentHead = New Solroza.Banking.CBS.CBSData.dGovernmentHead

            GetList = dGovernmentHead.GetList(intListOpt)

            dGovernmentHead = Nothing

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    Public Function AutoNo() As Integer
        Dim dGovernmentHead As New Solroza.Banking.CBS.CBSData.dGovernmentHead

        Try
            AutoNo = dGovernmentHead.AutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", g_modName)
        Finally
            ' Runs on success and on failure alike, releasing the data object reference.
            dGovernmentHead = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes one change-history entry for each field where row 0 of rsMain differs from the
    ''' property. A working date and a new batch number are taken before any comparison, so a batch
    ''' number is used even when nothing has changed.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            Dim CurrentDate As Object = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                Dim objChangeHistory As New bChangeHistory()
                ' Numeric columns are read through GetShortValue or GetIntegerValue before
                ' comparing, so the stored value and the property are compared as numbers.
                If GetShortValue(rsMain.Rows(0)("Code")) <> Me.Code Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, Me.iBatchID, "GovernmentHead", "Code", GetShortValue(rsMain.Rows(0)("Code")), "Old Code : " & GetShortValue(rsMain.Rows(0)("Code")), Me.Code, "New Code: " & Me.Code, Me.Code, 0, CurrentDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                End If
                ' Text is trimmed on both sides before comparing, and String.Concat turns a
                ' Nothing description into an empty string. For example, a stored " Tax " against
                ' a property of "Tax" writes no entry.
                If .Rows(0)("Discription").ToString().Trim <> String.Concat(Me.Discription, "").Trim Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, Me.iBatchID, "GovernmentHead", "Discription", .Rows(0)("Discription").ToString().Trim, "Old Desciption : " & .Rows(0)("Discription").ToString().Trim, String.Concat(Me.Discription, "").Trim, "New Desciption: " & String.Concat(Me.Discription, "").Trim, Me.Code, 0, CurrentDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                End If

                If GetShortValue(rsMain.Rows(0)("DefaultReq")) <> Me.DefaultReq Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, Me.iBatchID, "GovernmentHead", "DefaultReq", GetShortValue(rsMain.Rows(0)("DefaultReq")), "Old DefaultReq : " & GetShortValue(rsMain.Rows(0)("DefaultReq")), Me.DefaultReq, "New DefaultReq: " & Me.DefaultReq, Me.Code, 0, CurrentDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                End If
                If GetIntegerValue(rsMain.Rows(0)("DefaultSubHead")) <> Me.DefaultSubHead Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, Me.iBatchID, "GovernmentHead", "DefaultSubHead", GetIntegerValue(rsMain.Rows(0)("DefaultSubHead")), "Old DefaultSubHead : " & GetIntegerValue(rsMain.Rows(0)("DefaultSubHead")), Me.DefaultSubHead, "New DefaultSubHead: " & Me.DefaultSubHead, Me.Code, 0, CurrentDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                End If

                ' The same trimmed comparison as for the description is applied to the prefix
                ' code.
                If .Rows(0)("Prefixcode").ToString().Trim <> String.Concat(Me.PrefixCode, "").Trim Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, Me.iBatchID, "GovernmentHead", "Prefixcode", .Rows(0)("Prefixcode").ToString().Trim, "Old Prefixcode : " & .Rows(0)("Prefixcode").ToString().Trim, String.Concat(Me.PrefixCode, "").Trim, "New Prefixcode: " & String.Concat(Me.PrefixCode, "").Trim, Me.Code, 0, CurrentDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                End If
                ' Each entry records the old and new values, both as raw values and as labelled
                ' text, and carries the shared batch number and working date.
                If GetIntegerValue(rsMain.Rows(0)("RunningScrollNo")) <> Me.RunningScrollNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, Me.iBatchID, "GovernmentHead", "RunningScrollNo", GetIntegerValue(rsMain.Rows(0)("RunningScrollNo")), "Old RunningScrollNo : " & GetIntegerValue(rsMain.Rows(0)("RunningScrollNo")), Me.RunningScrollNo, "New RunningScrollNo: " & Me.RunningScrollNo, Me.Code, 0, CurrentDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                End If
                If GetIntegerValue(rsMain.Rows(0)("IndirectInd")) <> Me.IndirectInd Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, Me.iBatchID, "GovernmentHead", "IndirectInd", GetIntegerValue(rsMain.Rows(0)("IndirectInd")), "Old IndirectInd : " & GetIntegerValue(rsMain.Rows(0)("IndirectInd")), Me.IndirectInd, "New IndirectInd: " & Me.IndirectInd, Me.Code, 0, CurrentDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

End Class
