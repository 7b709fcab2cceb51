' Manages one delivery-channel parameters record holding DD and PO settings: an issuing account
' number, a crossing code, a commission pattern and a DD schedule type. GetRecord loads it through
' dDelChnlParameters with an empty key, and FillProperties copies row 0 into the properties.
' InsertUpdateRecord either prepares a fresh table with an added row (insert) or first calls
' RecordChanges (update). FillRs then writes the properties into row 0 and the table is saved.
' Change history is written for both paths. Updates log one entry per changed field through
' bChangeHistory, and inserts log one entry through ADDChangeHistory. The public Corrected fields
' supply the operator, node and branch for those entries.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSProc.basGen

Partial Public Class bDelChnlParameters : Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDelChnlParameters"
    Private mvarDDIssuAcno As Double 'local copy
    Private mvarDDCrossing As Short 'local copy
    Private mvarDDSchdType As String 'local copy
    Private mvarDDCommPattern As Short 'local copy
    Private mvarPOIssuAcNo As Double 'local copy
    Private mvarPOCrossing As Short 'local copy
    Private mvarPOCommPattern As Short 'local copy
    ''' <summary>
    ''' CorrectedOpr, CorrectedNode and CorrectedBranchCode are set by the caller and used only in
    ''' the change-history calls. A zero CorrectedBranchCode is replaced by 9999 during an insert,
    ''' and that replacement stays in the field.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer

    ''' <summary>
    ''' Holds the stored row between calls. RecordChanges depends on row 0 still holding the old
    ''' values when it runs.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property DDIssuAcno() As Double
        Get
            DDIssuAcno = mvarDDIssuAcno
        End Get
        Set(ByVal value As Double)
            mvarDDIssuAcno = value
        End Set
    End Property

    Public Property DDCrossing() As Short
        Get
            DDCrossing = mvarDDCrossing
        End Get
        Set(ByVal value As Short)
            mvarDDCrossing = value
        End Set
    End Property

    Public Property DDSchdType() As String
        Get
            DDSchdType = mvarDDSchdType
        End Get
        Set(ByVal value As String)
            mvarDDSchdType = value
        End Set
    End Property

    Public Property DDCommPattern() As Short
        Get
            DDCommPattern = mvarDDCommPattern
        End Get
        Set(ByVal value As Short)
            mvarDDCommPattern = value
        End Set
    End Property

    Public Property POIssuAcNo() As Double
        Get
            POIssuAcNo = mvarPOIssuAcNo
        End Get
        Set(ByVal value As Double)
            mvarPOIssuAcNo = value
        End Set
    End Property

    Public Property POCrossing() As Short
        Get
            POCrossing = mvarPOCrossing
        End Get
        Set(ByVal value As Short)
            mvarPOCrossing = value
        End Set
    End Property

    Public Property POCommPattern() As Short
        Get
            POCommPattern = mvarPOCommPattern
        End Get
        Set(ByVal value As Short)
            mvarPOCommPattern = value
        End Set
    End Property

    ''' <summary>
    ''' Null numeric columns become 0 and a null schedule type becomes "". This matches how
    ''' RecordChanges reads the same columns, so both sides compare on equal terms.
    ''' </summary>
    Private Sub FillProperties()
        Const ProcName As String = "FillProperties"

        Try

            With rsMain

                DDIssuAcno = IIf(IsDBNull(.Rows(0)("DDIssuAcno")), 0, .Rows(0)("DDIssuAcno"))
                ' The value arrives as Object and is narrowed to Short. A stored value outside
                ' the Short range throws OverflowException, which is rethrown through
                ' LANVOVEXError.
                DDCrossing = IIf(IsDBNull(.Rows(0)("DDCrossing")), 0, .Rows(0)("DDCrossing"))
                DDSchdType = IIf(IsDBNull(.Rows(0)("DDSchdType")), "", .Rows(0)("DDSchdType"))
                DDCommPattern = IIf(IsDBNull(.Rows(0)("DDCommPattern")), 0, .Rows(0)("DDCommPattern"))
                POIssuAcNo = IIf(IsDBNull(.Rows(0)("POIssuAcNo")), 0, .Rows(0)("POIssuAcNo"))
                POCrossing = IIf(IsDBNull(.Rows(0)("POCrossing")), 0, .Rows(0)("POCrossing"))
                POCommPattern = IIf(IsDBNull(.Rows(0)("POCommPattern")), 0, .Rows(0)("POCommPattern"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes row 0 only and leaves the auto column untouched. A 0 number or an empty string is
    ''' stored as DBNull. For example, POCrossing 0 is saved as null and POCrossing 2 as 2.
    ''' </summary>
    Private Sub FillRs()
        Const ProcName As String = "FillRs"

        Try

            With rsMain

                .Rows(0)("DDIssuAcno") = IIf(DDIssuAcno = 0, System.DBNull.Value, DDIssuAcno)
                .Rows(0)("DDCrossing") = IIf(DDCrossing = 0, System.DBNull.Value, DDCrossing)
                .Rows(0)("DDSchdType") = IIf(DDSchdType = "", System.DBNull.Value, DDSchdType)
                .Rows(0)("DDCommPattern") = IIf(DDCommPattern = 0, System.DBNull.Value, DDCommPattern)
                .Rows(0)("POIssuAcNo") = IIf(POIssuAcNo = 0, System.DBNull.Value, POIssuAcNo)
                .Rows(0)("POCrossing") = IIf(POCrossing = 0, System.DBNull.Value, POCrossing)
                .Rows(0)("POCommPattern") = IIf(POCommPattern = 0, System.DBNull.Value, POCommPattern)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' The empty key asks the data layer for the parameters record without naming one. The optional
    ''' dt is passed through to it. The method returns True and fills the properties only when a row
    ''' comes back, and returns False otherwise.
    ''' </summary>
    Public Function GetRecord(Optional ByVal dt As DataTable = Nothing) As Boolean

        Const ProcName As String = "GetRecord"
        Dim db As New dDelChnlParameters

        Try

            db = New dDelChnlParameters
            rsMain = db.GetRecord("", dt)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function

            End If
            GetRecord = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Const ProcName As String = "InsertUpdateRecord"
        Dim l_ReturnValue As Boolean
        Dim db As New dDelChnlParameters

        Try

            db = New dDelChnlParameters
            ' Or evaluates both operands, and a missing table is handled the same way as an
            ' insert.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' This reload supplies the table's columns. If a stored row exists, FillProperties
                ' also runs and reloads the properties from it.
                GetRecord()
                ' Rows.Add appends the blank row after any row that GetRecord returned.
                rsMain.Rows.Add(rsMain.NewRow)
            ElseIf UpdateMode = DataUpdateEnum.Update Then
                ' This must run before FillRs: the comparison reads the old values from row 0, and
                ' FillRs overwrites them.
                RecordChanges()
            End If
            FillRs()
            l_ReturnValue = db.InsertUpdateRecord(rsMain)
            If UpdateMode = DataUpdateEnum.Insert Then
                ' 9999 is the same branch code that RecordChanges always uses.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ' The auto value is read after saving. Appending "" turns DBNull into an empty
                ' string, and Val turns that into 0 instead of raising an error.
                ADDChangeHistory(CorrectedBranchCode, "DelChnlParameters", "Auto", Val(rsMain.Rows(0).Item("auto") & ""), "New Auto " & Val(rsMain.Rows(0).Item("auto") & ""), Val(rsMain.Rows(0).Item("auto") & ""), 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Val(rsMain.Rows(0).Item("auto") & ""), 0, Nothing, Nothing, 0)
            End If
            db = Nothing
            InsertUpdateRecord = l_ReturnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each stored column in row 0 with its property and logs one bChangeHistory entry per
    ''' differing field, with old and new values and text labels. The branch and user are fixed at
    ''' 9999 and 1. The working date is fetched for that branch.
    ''' </summary>
    Private Sub RecordChanges()
        Const ProcName As String = "RecordChanges"
        Dim l_WorkingDate As Object
        Dim l_ChangeID As Integer
        Dim objChange As bChangeHistory
        Dim l_ChangeInfo As Boolean
        Dim l_DDCommPattern As Short
        Dim l_DDCrossing As Short
        Dim l_DDIssuAcno As Double
        Dim l_DDSchdType As String
        Dim l_POCommPattern As Short
        Dim l_POCrossing As Short
        Dim l_POIssuAcNo As Double
        Dim l_BranchCode As Short
        Dim l_UserID As Short

        Try

            l_BranchCode = 9999
            l_UserID = 1

            l_WorkingDate = FetchWorkingDate(l_BranchCode)

            ' One batch ID is drawn for the whole call so that every field entry from this update
            ' shares it. It is drawn before any comparison, so one is used even when nothing
            ' differs.
            l_ChangeID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                ' Nulls read as 0 or "", exactly as FillProperties does. So a stored null compared
                ' with a property of 0 counts as no change.
                l_DDIssuAcno = IIf(IsDBNull(.Rows(0)("DDIssuAcno")), 0, .Rows(0)("DDIssuAcno"))
                l_DDCrossing = IIf(IsDBNull(.Rows(0)("DDCrossing")), 0, .Rows(0)("DDCrossing"))
                l_DDSchdType = IIf(IsDBNull(.Rows(0)("DDSchdType")), "", .Rows(0)("DDSchdType"))
                l_DDCommPattern = IIf(IsDBNull(.Rows(0)("DDCommPattern")), 0, .Rows(0)("DDCommPattern"))
                l_POIssuAcNo = IIf(IsDBNull(.Rows(0)("POIssuAcNo")), 0, .Rows(0)("POIssuAcNo"))
                l_POCrossing = IIf(IsDBNull(.Rows(0)("POCrossing")), 0, .Rows(0)("POCrossing"))
                l_POCommPattern = IIf(IsDBNull(.Rows(0)("POCommPattern")), 0, .Rows(0)("POCommPattern"))

                objChange = New bChangeHistory
                ' Example: stored DDIssuAcno 1001 and property 1002 give one entry with old value
                ' 1001, new value 1002, and the labels "Old DDIssuAcno: 1001" and "New DDIssuAcno:
                ' 1002".
                If l_DDIssuAcno <> DDIssuAcno Then
                    l_ChangeInfo = True
                    objChange.AddChanges(l_BranchCode, l_ChangeID, "DelChnlParameters", _
                    "DDIssuAcno", l_DDIssuAcno, "Old DDIssuAcno: " & l_DDIssuAcno, _
                    DDIssuAcno, "New DDIssuAcno: " & DDIssuAcno, 0, 0, l_WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, 0, 0, Val(CStr(l_UserID)), CorrectedNode)
                End If

                If l_DDCrossing <> DDCrossing Then
                    l_ChangeInfo = True
                    objChange.AddChanges(l_BranchCode, l_ChangeID, "DelChnlParameters", _
                    "DDCrossing", l_DDCrossing, "Old DDCrossing: " & l_DDCrossing, _
                    DDCrossing, "New DDCrossing: " & DDCrossing, 0, 0, l_WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, 0, 0, Val(CStr(l_UserID)), CorrectedNode)
                End If

                ' VB string equality treats Nothing and "" as equal, so a property left as Nothing
                ' does not log a change against a null stored type.
                If l_DDSchdType <> DDSchdType Then
                    l_ChangeInfo = True
                    objChange.AddChanges(l_BranchCode, l_ChangeID, "DelChnlParameters", _
                    "DDSchdType", l_DDSchdType, "Old DDSchdType: " & l_DDSchdType, _
                    DDSchdType, "New DDSchdType: " & DDSchdType, 0, 0, l_WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, 0, 0, Val(CStr(l_UserID)), CorrectedNode)
                End If

                If l_DDCommPattern <> DDCommPattern Then
                    l_ChangeInfo = True
                    objChange.AddChanges(l_BranchCode, l_ChangeID, "DelChnlParameters", _
                    "DDCommPattern", l_DDCommPattern, "Old DDCommPattern: " & l_DDCommPattern, _
                    DDCommPattern, "New DDCommPattern: " & DDCommPattern, 0, 0, l_WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, 0, 0, Val(CStr(l_UserID)), CorrectedNode)
                End If

                If l_POIssuAcNo <> POIssuAcNo Then
                    l_ChangeInfo = True
                    objChange.AddChanges(l_BranchCode, l_ChangeID, "DelChnlParameters", _
                    "POIssuAcNo", l_POIssuAcNo, "Old POIssuAcNo: " & l_POIssuAcNo, _
                    POIssuAcNo, "New POIssuAcNo: " & POIssuAcNo, 0, 0, l_WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, 0, 0, Val(CStr(l_UserID)), CorrectedNode)
                End If

                If l_POCrossing <> POCrossing Then
                    l_ChangeInfo = True
                    objChange.AddChanges(l_BranchCode, l_ChangeID, "DelChnlParameters", _
                    "POCrossing", l_POCrossing, "Old POCrossing: " & l_POCrossing, _
                    POCrossing, "New POCrossing: " & POCrossing, 0, 0, l_WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, 0, 0, Val(CStr(l_UserID)), CorrectedNode)
                End If

                ' Each field is checked on its own, so an update that changes three fields adds
                ' three entries under the same batch ID.
                If l_POCommPattern <> POCommPattern Then
                    l_ChangeInfo = True
                    objChange.AddChanges(l_BranchCode, l_ChangeID, "DelChnlParameters", _
                    "POCommPattern", l_POCommPattern, "Old POCommPattern: " & l_POCommPattern, _
                    POCommPattern, "New POCommPattern: " & POCommPattern, 0, 0, l_WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, 0, 0, Val(CStr(l_UserID)), CorrectedNode)
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, "")
        End Try
    End Sub

End Class
