' Holds one tax master record keyed by a short Code and moves it between a DataTable from
' dSTaxMaster and typed properties. GetRecord fills the properties and resolves display names for
' both GL account numbers. InsertUpdateRecord writes the properties back, saves through the data
' layer and records change history: an entry per changed field on update, or one entry on insert.
' IsValid is a separate check that InsertUpdateRecord does not call, and it leaves its reason in
' ErrMsg. The remaining public methods pass straight through to the data layer for lists,
' numbering, set-off calculation and cheque query data.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Web
Imports System.Web.Services

Public Class bsTaxMaster
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bsTaxMaster"

    Private mvarCode As Int16
    Private mvarDescr As String
    Private mvarHeadingItem As Int16
    ''' <summary>
    ''' GL account numbers are held as Double; 0 means none and is stored as DBNull by FillRs.
    ''' </summary>
    Private mvarGLAcNo As Double
    Private mvarRecGLAcNo As Double
    ''' <summary>
    ''' The two names are set by GetRecord through gAccountName, and DispGLAcName is also set by
    ''' IsValid. ErrMsg is assigned only when IsValid fails, so an earlier message survives a later
    ''' successful call.
    ''' </summary>
    Public DispGLAcName, RecGLAcName, ErrMsg As String

    Private rsMain As DataTable
    Public CorrectedOpr As Int32
    Public CorrectedNode As Integer
    Private dr As DataRow

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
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
    Public Property HeadingItem() As Short
        Get
            HeadingItem = mvarHeadingItem
        End Get
        Set(ByVal Value As Short)
            mvarHeadingItem = Value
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
    Public Property RecGlAcNo() As Double
        Get
            RecGlAcNo = mvarRecGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarRecGLAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' DBNull reads as 0 or an empty string for each column.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            Code = IIf(IsDBNull(dr("Code")), 0, dr("Code"))
            Descr = IIf(IsDBNull(dr("Descr")), "", dr("Descr"))
            HeadingItem = IIf(IsDBNull(dr("HeadingItem")), 0, dr("HeadingItem"))
            GlAcNo = IIf(IsDBNull(dr("GLAcNo")), 0, dr("GLAcNo"))
            RecGlAcNo = IIf(IsDBNull(dr("RecGlAcNo")), 0, dr("RecGlAcNo"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Descr, GLAcNo and RecGlAcNo become DBNull when empty or 0, but HeadingItem is written as it
    ''' is, so a HeadingItem of 0 is stored as 0 rather than null. Code is not written here.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("Descr") = IIf(Descr = "", System.DBNull.Value, Descr)
            dr("HeadingItem") = HeadingItem
            dr("GLAcNo") = IIf(GlAcNo = 0, System.DBNull.Value, GlAcNo)
            dr("RecGlAcNo") = IIf(RecGlAcNo = 0, System.DBNull.Value, RecGlAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Account names are looked up only for numbers above 0. For example, a row with a null GLAcNo
    ''' gives GlAcNo 0 and an empty DispGLAcName. When no row is found it returns False and leaves
    ''' the properties and names unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Int16) As Boolean
        Try
            Dim dSTax As New dSTaxMaster
            rsMain = dSTax.GetRecord(pCode, Nothing)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                DispGLAcName = ""
                If mvarGLAcNo > 0 Then
                    DispGLAcName = gAccountName(mvarGLAcNo)
                End If
                RecGLAcName = ""
                If mvarRecGLAcNo > 0 Then
                    RecGLAcName = gAccountName(mvarRecGLAcNo)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dSTax As New dSTaxMaster
        Try
            ' Loads the table for code 0 to get its columns when none is loaded, and always does
            ' so for inserts.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then GetRecord(0)
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                ' Every mode other than Insert logs changes, here before FillRs overwrites the
                ' row, because RecordChanges reads the old values from dr.
                dr = rsMain.Rows(0)
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = dSTax.InsertUpdateRecord(rsMain)
            ' Reading the saved row back supplies the Code used as the key of the insert history
            ' entry.
            FillProperties()
            If UpdateMode = DataUpdateEnum.Insert Then
                Call ADDChangeHistory(9999, "STaxMaster", "Code", Code, "New STax Code " & Code, Code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Code, 0, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dSTax = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only GlAcNo is checked; RecGlAcNo is not. With GlAcNo 0 it returns True at once, leaving
    ''' DispGLAcName empty. Otherwise the account must have an Expense base type and a general node
    ''' type, or Msg1385 is set; it must then have a non-empty name, or Msg1386 is set. Each failure
    ''' stores the message followed by '|' in ErrMsg and leaves through Exit Function, so the
    ''' function returns its default, False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            DispGLAcName = ""
            If mvarGLAcNo > 0 Then
                If gBaseType(mvarGLAcNo) <> BaseTypeEnum.Expense Then
                    ErrMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1385") & "|"
                    Exit Function
                End If
                If gNodeType(mvarGLAcNo) <> eNodeType.eGeneral Then
                    ErrMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1385") & "|"
                    Exit Function
                End If
                DispGLAcName = gAccountName(mvarGLAcNo)
                If DispGLAcName = "" Then
                    ErrMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1386") & "|"
                    Exit Function
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim dSTaxMaster As New dSTaxMaster
            Return dSTaxMaster.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function AutoNo() As Integer
        Try
            Dim dSTaxMaster As New dSTaxMaster
            AutoNo = dSTaxMaster.AutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the date, percentage and branch straight to the data layer and returns its table; no
    ''' property of this object is used.
    ''' </summary>
    Public Function CalcSetOff(ByVal mDate As Object, ByVal mPercent As Double, ByVal mBranchCode As Integer) As DataTable
        Try
            Dim dSTaxMaster As New dSTaxMaster
            CalcSetOff = dSTaxMaster.CalcSetOff(mDate, mPercent, mBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcSetOff", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Uses only its arguments, not the loaded record.
    ''' </summary>
    Public Function GetMOFGlobalChqQueryData(ByVal chequeNo As Long, ByVal workingDate As Date) As DataTable
        Dim dSGlobalChq As dSTaxMaster = New dSTaxMaster
        Try
            GetMOFGlobalChqQueryData = dSGlobalChq.GetMOFGlobalChqQueryData(chequeNo, workingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMOFGlobalChqQueryData", gModuleName)
        Finally
            dSGlobalChq = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored values from dr, which InsertUpdateRecord has just pointed at the first row,
    ''' into locals that shadow the fields, and compares each with its property. Every difference is
    ''' logged under one correction batch ID, with the working date and Code as the record key.
    ''' Strings are compared without trimming, so a stored 'VAT ' against 'VAT' is logged as a
    ''' change.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim WorkingDate As Object, CorrectionBatchId As Integer
            Dim HistoryNeeded As Boolean
            Const pModule As Int16 = 9999

            WorkingDate = FetchWorkingDate(pModule)
            CorrectionBatchId = GetCorrectionBatchID()
            With rsMain
                Dim mvarCode As Int16 = IIf(IsDBNull(dr("Code")), 0, dr("Code"))
                Dim mvarDescr As String = IIf(IsDBNull(dr("Descr")), "", dr("Descr"))
                Dim mvarHeadingItem As Int16 = IIf(IsDBNull(dr("HeadingItem")), 0, dr("HeadingItem"))
                Dim mvarGlAcNo As Double = IIf(IsDBNull(dr("GLAcNo")), 0, dr("GLAcNo"))
                Dim mvarRecGlAcNo As Double = IIf(IsDBNull(dr("RecGlAcNo")), 0, dr("RecGlAcNo"))
                Dim bChangeHistory As New bChangeHistory

                ' Code is compared even though FillRs never writes it, so a Code changed on the
                ' object is logged while the column keeps its stored value.
                If mvarCode <> Code Then
                    HistoryNeeded = True
                    bChangeHistory.AddChanges(pModule, CorrectionBatchId, "STaxMaster", "Code", mvarCode, "Old Code : " & mvarCode, Code, "New Code : " & Code, Code, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If mvarDescr <> Descr Then
                    HistoryNeeded = True
                    bChangeHistory.AddChanges(pModule, CorrectionBatchId, "STaxMaster", "Descr", mvarDescr, "Old Descr : " & mvarDescr, Descr, "New Descr : " & Descr, Code, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If mvarHeadingItem <> HeadingItem Then
                    HistoryNeeded = True
                    bChangeHistory.AddChanges(pModule, CorrectionBatchId, "STaxMaster", "HeadingItem", mvarHeadingItem, "Old HeadingItem : " & mvarHeadingItem, HeadingItem, "New HeadingItem : " & HeadingItem, Code, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If mvarGlAcNo <> GlAcNo Then
                    HistoryNeeded = True
                    bChangeHistory.AddChanges(pModule, CorrectionBatchId, "STaxMaster", "GLAcNo", mvarGlAcNo, "Old GLAcNo : " & mvarGlAcNo, GlAcNo, "New GLAcNo : " & GlAcNo, Code, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If mvarRecGlAcNo <> RecGlAcNo Then
                    HistoryNeeded = True
                    bChangeHistory.AddChanges(pModule, CorrectionBatchId, "STaxMaster", "RecGLAcNo", mvarRecGlAcNo, "Old RecGLAcNo : " & mvarRecGlAcNo, RecGlAcNo, "New RecGLAcNo : " & RecGlAcNo, Code, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Each call takes a new ChangeHistoryBatchID from the running numbers, so RecordChanges calls
    ''' it once per update to keep all of that update's entries in one batch.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim bRunningNo As New bRunningNumbers
        Try
            GetCorrectionBatchID = bRunningNo.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function
End Class
