' Keeps one vault-type record (VaultType, BaseType, Description, LangId) in properties, loads and
' saves it through the dVaultType data layer, and writes change history around Insert and Update
' saves. GetRecord puts the table in rsMain and copies row 0 into the properties.
' InsertUpdateRecord writes the properties back with FillRs and hands the table, VaultType and the
' PEnUs flag to the data layer. On Update, RecordChanges first compares row 0 with the properties
' and logs each differing field under one batch ID. On Insert, a single "New VaultType" entry is
' added after the save. CorrectedOpr, CorrectedNode and CorrectedBranchCode supply the operator,
' node and branch for those entries.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bVaultType
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bVaultType"
    Private rsMain As DataTable
    Public ErrorStr As String
    Private m_objData As New dVaultType
    Private mvarVaultType As Integer 'local copy
    Private mvarBaseType As Integer 'local copy
    Private mvarDescription As String 'local copy
    Private mvarLangId As String 'local copy
    ''' <summary>
    ''' Batch ID drawn in RecordChanges and shared by every change entry written in that call.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set True by RecordChanges when any compared field differs; nothing here sets it back to
    ''' False.
    ''' </summary>
    Private bDataChanged As Boolean
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' A value of 0 is replaced with 9999 before history is written, and that replacement stays in
    ''' the field for later calls.
    ''' </summary>
    Public CorrectedBranchCode As Integer

    Public Property VaultType() As Integer
        Get
            VaultType = mvarVaultType
        End Get
        Set(ByVal Value As Integer)
            mvarVaultType = Value
        End Set
    End Property

    Public Property BaseType() As Integer
        Get
            BaseType = mvarBaseType
        End Get
        Set(ByVal Value As Integer)
            mvarBaseType = Value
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
    Public Property LangId() As String
        Get
            LangId = mvarLangId
        End Get
        Set(ByVal Value As String)
            mvarLangId = Value
        End Set
    End Property

    Private ReadOnly Property objData() As dVaultType
        Get
            objData = m_objData
        End Get
    End Property

    Private Sub FillProperties()
        If rsMain Is Nothing = False Then
            Dim ri As System.Globalization.CultureInfo
            Dim uiCulture As String = ""
            ri = System.Threading.Thread.CurrentThread.CurrentUICulture
            uiCulture = ri.TextInfo.CultureName
            With rsMain.Rows(0)
                Try
                    VaultType = IIf(IsDBNull(.Item("VaultType")) = True, 0, .Item("VaultType"))
                    BaseType = IIf(IsDBNull(.Item("BaseType")) = True, 0, .Item("BaseType"))
                    Description = IIf(IsDBNull(.Item("Description")) = True, "", .Item("Description"))
                    LangId = IIf(IsDBNull(.Item("LangId")) = True, "", .Item("LangId"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' Writes BaseType and Description into the row, storing 0 and empty text as DBNull. In VB a
    ''' Nothing string equals "", so a Nothing Description is stored as DBNull too. VaultType is not
    ''' written here; the data layer receives it as a separate argument.
    ''' </summary>
    Private Sub FillRs(ByRef UpdateMode As DataUpdateEnum, ByVal PEnUS As Integer)
        If rsMain Is Nothing = False Then
            Dim ri As System.Globalization.CultureInfo
            Dim uiCulture As String = ""
            ri = System.Threading.Thread.CurrentThread.CurrentUICulture
            uiCulture = ri.TextInfo.CultureName
            With rsMain
                Dim myCurrentRow As DataRow
                Try
                    If UpdateMode = DataUpdateEnum.Insert Then
                        myCurrentRow = .NewRow()
                        myCurrentRow.Item("BaseType") = IIf(BaseType = 0, DBNull.Value, BaseType)
                        myCurrentRow.Item("Description") = IIf(Description = "", DBNull.Value, Description)
                        ' When PEnUS is 0, LangId is the thread's UI culture name, for example
                        ' fr-FR under a French (France) UI culture, or DBNull if that name is
                        ' empty. Any other value stores en-US.
                        If PEnUS = 0 Then
                            myCurrentRow.Item("LangId") = IIf(uiCulture = "", DBNull.Value, uiCulture)
                        Else
                            myCurrentRow.Item("LangId") = "en-US"
                        End If

                        .Rows.Add(myCurrentRow)
                    Else
                        myCurrentRow = .Rows.Item(0)
                        myCurrentRow.Item("BaseType") = IIf(BaseType = 0, DBNull.Value, BaseType)
                        myCurrentRow.Item("Description") = IIf(Description = "", DBNull.Value, Description)
                        If PEnUS = 0 Then
                            myCurrentRow.Item("LangId") = IIf(uiCulture = "", DBNull.Value, uiCulture)
                        Else
                            myCurrentRow.Item("LangId") = "en-US"
                        End If

                    End If
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillRs", gModuleName)
                End Try
            End With
        End If
    End Sub
    Public Function GetList(ByVal Order As myListOptions) As DataTable
        GetList = Nothing
        Try
            GetList = objData.GetList(Order)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function GetRecord(ByVal pVaultType As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            rsMain = objData.GetRecord(pVaultType)
            ' Returns False with ErrorStr set to the Trn0551 message when no row comes back;
            ' otherwise row 0 fills the properties.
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
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, ByVal PEnUs As Integer) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            ' Insert reloads rsMain through GetRecord(0) so the table has its columns before
            ' FillRs calls NewRow.
            If UpdateMode = DataUpdateEnum.Insert Then GetRecord(0)
            ' RecordChanges must run before FillRs, because it compares the values still stored in
            ' row 0 with the new properties. Once FillRs has copied the properties into the row,
            ' there would be no differences left to log. It also reads row 0, so an Update expects
            ' a prior GetRecord.
            If UpdateMode = DataUpdateEnum.Update Then RecordChanges()
            FillRs(UpdateMode, PEnUs)
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain, PEnUs, VaultType)
            If InsertUpdateRecord Then
                FillProperties()
            End If
            ' This entry is written whenever the mode is Insert, after the save call. It uses
            ' VaultType as it stands then, which is reread from row 0 if the save returned True.
            If UpdateMode = DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                ADDChangeHistory(CorrectedBranchCode, "VaultType", "VaultType", VaultType, "New VaultType " & VaultType, VaultType, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, VaultType, 0, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Logs one change-history entry for each field whose value stored in row 0 differs from the
    ''' matching property. All entries share the working date of the branch and a batch ID that is
    ''' requested before any comparison is made.
    ''' </summary>
    Public Sub RecordChanges()
        Try
            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            Dim Workingdate As Object = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            Dim objCh As New bChangeHistory
            ' Both sides are compared as Integers after GetIntegerValue converts the stored value.
            If GetIntegerValue(rsMain.Rows(0).Item("VaultType")) <> VaultType Then
                bDataChanged = True
                objCh.AddChanges(CorrectedBranchCode, iBatchID, "VaultType", "VaultType", GetIntegerValue(rsMain.Rows(0).Item("VaultType")), "Old VaultType : " & GetIntegerValue(rsMain.Rows(0).Item("VaultType")), VaultType, "New VaultType: " & VaultType, VaultType, 0, Workingdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, VaultType, 0, Nothing, Nothing)
            End If
            ' Text is compared after trimming, and & "" turns Nothing into "". For example, a
            ' stored "Main  " against a Description of "Main" counts as unchanged and logs
            ' nothing.
            If rsMain.Rows(0).Item("Description").ToString.Trim <> (Description & "").Trim Then
                bDataChanged = True
                objCh.AddChanges(CorrectedBranchCode, iBatchID, "VaultType", "Description", rsMain.Rows(0).Item("Description").ToString.Trim, "Old Description : " & rsMain.Rows(0).Item("Description").ToString.Trim, (Description & "").Trim, "New Description: " & (Description & "").Trim, VaultType, 0, Workingdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, VaultType, 0, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0).Item("BaseType")) <> BaseType Then
                bDataChanged = True
                objCh.AddChanges(CorrectedBranchCode, iBatchID, "VaultType", "BaseType", GetIntegerValue(rsMain.Rows(0).Item("BaseType")), "Old BaseType : " & GetIntegerValue(rsMain.Rows(0).Item("BaseType")), BaseType, "New BaseType: " & BaseType, VaultType, 0, Workingdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, VaultType, 0, Nothing, Nothing)
            End If
            ' Compares against the LangId property, while FillRs later sets the row's LangId from
            ' PEnUs and the UI culture instead.
            If rsMain.Rows(0).Item("LangId").ToString.Trim <> (LangId & "").Trim Then
                bDataChanged = True
                objCh.AddChanges(CorrectedBranchCode, iBatchID, "VaultType", "LangId", rsMain.Rows(0).Item("LangId").ToString.Trim, "Old LangId : " & rsMain.Rows(0).Item("LangId").ToString.Trim, (LangId & "").Trim, "New LangId: " & (LangId & "").Trim, VaultType, 0, Workingdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, VaultType, 0, Nothing, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
