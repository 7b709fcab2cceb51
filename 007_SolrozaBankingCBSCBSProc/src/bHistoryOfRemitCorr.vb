' Business object for one correction-history row tied to a remittance transaction. It holds the
' row's columns as properties and moves them between those properties and a DataTable returned by
' a CBSData.dHistoryOfRemitCorr data object. GetRecord loads rsMain and copies its first row into
' the fields through FillProperties. InsertUpdateRecord pushes the fields back through FillRs,
' saves, and reads them back. Pass and Reject each load the record into a separate instance, check
' that it is still unauthorised, then stamp the authorisation fields and save; before that, Pass
' copies the new favouring into the remittance detail row and, for BC items, into the pay order
' row. Failures are rethrown wrapped by LANVOVEXError with the method name and gModuleName.
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bHistoryOfRemitCorr
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bHistoryOfRemitCorr"
    ''' <summary>
    ''' Holds a business message when GetRecord, Pass or Reject returns False; nothing clears it on
    ''' success, so it can still hold a message from an earlier call.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Table last returned by the data object; FillProperties reads and FillRs writes only its
    ''' first row, and InsertUpdateRecord hands the whole table to the data object.
    ''' </summary>
    Private rsMain As DataTable

    Private mvarAutoNo As Integer
    ''' <summary>
    ''' Read-only to callers: only FillProperties sets it, from the AutoNo column, and FillRs never
    ''' writes it back.
    ''' </summary>
    Public ReadOnly Property AutoNo() As Integer
        Get
            Return mvarAutoNo
        End Get
    End Property

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Private mvarTrnDate As DateTime
    Public Property TrnDate() As DateTime
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal Value As DateTime)
            mvarTrnDate = Value
        End Set
    End Property

    Private mvarTrnRemDetAuto As Integer
    Public Property TrnRemDetAuto() As Integer
        Get
            Return mvarTrnRemDetAuto
        End Get
        Set(ByVal Value As Integer)
            mvarTrnRemDetAuto = Value
        End Set
    End Property

    Private mvarPOTrnAuto As Integer
    Public Property POTrnAuto() As Integer
        Get
            Return mvarPOTrnAuto
        End Get
        Set(ByVal Value As Integer)
            mvarPOTrnAuto = Value
        End Set
    End Property

    Private mvarSubTrCode As String
    Public Property SubTrCode() As String
        Get
            Return mvarSubTrCode
        End Get
        Set(ByVal Value As String)
            mvarSubTrCode = Value
        End Set
    End Property

    Private mvarAcNo As Long
    Public Property AcNo() As Long
        Get
            Return mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Private mvarInstNo As Integer
    Public Property InstNo() As Integer
        Get
            Return mvarInstNo
        End Get
        Set(ByVal Value As Integer)
            mvarInstNo = Value
        End Set
    End Property

    Private mvarInstAlpha As String
    Public Property InstAlpha() As String
        Get
            Return mvarInstAlpha
        End Get
        Set(ByVal Value As String)
            mvarInstAlpha = Value
        End Set
    End Property

    Private mvarOldFavouring As String
    Public Property OldFavouring() As String
        Get
            Return mvarOldFavouring
        End Get
        Set(ByVal Value As String)
            mvarOldFavouring = Value
        End Set
    End Property

    Private mvarNewFavouring As String
    Public Property NewFavouring() As String
        Get
            Return mvarNewFavouring
        End Get
        Set(ByVal Value As String)
            mvarNewFavouring = Value
        End Set
    End Property

    Private mvarOldRemConstituentBranchCode As Integer
    Public Property OldRemConstituentBranchCode() As Integer
        Get
            Return mvarOldRemConstituentBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarOldRemConstituentBranchCode = Value
        End Set
    End Property

    Private mvarNewRemConstituentBranchCode As Integer
    Public Property NewRemConstituentBranchCode() As Integer
        Get
            Return mvarNewRemConstituentBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarNewRemConstituentBranchCode = Value
        End Set
    End Property

    Private mvarEntryOpr As Integer
    Public Property EntryOpr() As Integer
        Get
            Return mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property

    Private mvarEntryDate As DateTime
    Public Property EntryDate() As DateTime
        Get
            Return mvarEntryDate
        End Get
        Set(ByVal Value As DateTime)
            mvarEntryDate = Value
        End Set
    End Property

    Private mvarEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Private mvarAuthoOpr As Integer
    Public Property AuthoOpr() As Integer
        Get
            Return mvarAuthoOpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoOpr = Value
        End Set
    End Property

    Private mvarAuthoDate As DateTime
    Public Property AuthoDate() As DateTime
        Get
            Return mvarAuthoDate
        End Get
        Set(ByVal Value As DateTime)
            mvarAuthoDate = Value
        End Set
    End Property

    Private mvarAuthoNode As Integer
    Public Property AuthoNode() As Integer
        Get
            Return mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Private mvarAuthorised As Integer
    ''' <summary>
    ''' Pass and Reject both set this to 1, and both refuse to act on a record that is already at 1.
    ''' </summary>
    Public Property Authorised() As Integer
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    Private mvarStatus As Integer
    ''' <summary>
    ''' Reject sets 9; Pass leaves it as loaded.
    ''' </summary>
    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' With no rows, the properties keep their previous values. Nullable columns read DBNull as 0,
    ''' and string columns read it as an empty string through ToString. AutoNo, BranchCode,
    ''' TrnRemDetAuto and InstNo are converted directly, so DBNull in any of them throws and is
    ''' rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            ' Only row 0 is mapped; any further rows are ignored.
            With rsMain.Rows(0)

                mvarAutoNo = CInt(.Item("AutoNo"))
                mvarBranchCode = CInt(.Item("BranchCode"))
                mvarTrnDate = GetDateFromDB(.Item("TrnDate"))
                mvarTrnRemDetAuto = CInt(.Item("TrnRemDetAuto"))
                If IsDBNull(.Item("POTrnAuto")) Then
                    mvarPOTrnAuto = 0
                Else
                    mvarPOTrnAuto = CInt(.Item("POTrnAuto"))
                End If
                mvarSubTrCode = .Item("SubTrCode").ToString
                If IsDBNull(.Item("AcNo")) Then
                    mvarAcNo = 0
                Else
                    mvarAcNo = CLng(.Item("AcNo"))
                End If
                mvarInstNo = CInt(.Item("InstNo"))
                mvarInstAlpha = .Item("InstAlpha").ToString
                mvarOldFavouring = .Item("OldFavouring").ToString
                mvarNewFavouring = .Item("NewFavouring").ToString
                If IsDBNull(.Item("OldRemConstituentBranchCode")) Then
                    mvarOldRemConstituentBranchCode = 0
                Else
                    mvarOldRemConstituentBranchCode = CInt(.Item("OldRemConstituentBranchCode"))
                End If
                If IsDBNull(.Item("NewRemConstituentBranchCode")) Then
                    mvarNewRemConstituentBranchCode = 0
                Else
                    mvarNewRemConstituentBranchCode = CInt(.Item("NewRemConstituentBranchCode"))
                End If
                If IsDBNull(.Item("EntryOpr")) Then
                    mvarEntryOpr = 0
                Else
                    mvarEntryOpr = CInt(.Item("EntryOpr"))
                End If
                mvarEntryDate = GetDateFromDB(.Item("EntryDate"))
                If IsDBNull(.Item("EntryNode")) Then
                    mvarEntryNode = 0
                Else
                    mvarEntryNode = CInt(.Item("EntryNode"))
                End If
                If IsDBNull(.Item("AuthoOpr")) Then
                    mvarAuthoOpr = 0
                Else
                    mvarAuthoOpr = CInt(.Item("AuthoOpr"))
                End If
                mvarAuthoDate = GetDateFromDB(.Item("AuthoDate"))
                If IsDBNull(.Item("AuthoNode")) Then
                    mvarAuthoNode = 0
                Else
                    mvarAuthoNode = CInt(.Item("AuthoNode"))
                End If
                If IsDBNull(.Item("Authorised")) Then
                    mvarAuthorised = 0
                Else
                    mvarAuthorised = CInt(.Item("Authorised"))
                End If
                If IsDBNull(.Item("Status")) Then
                    mvarStatus = 0
                Else
                    mvarStatus = CInt(.Item("Status"))
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            ' Without a loaded row this writes nothing, so the save in InsertUpdateRecord then
            ' receives the table unchanged.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            ' Only row 0 is written, and its AutoNo column is left as the table holds it.
            With rsMain.Rows(0)
                .Item("BranchCode") = mvarBranchCode
                .Item("TrnDate") = GetDateForDB(mvarTrnDate)
                .Item("TrnRemDetAuto") = mvarTrnRemDetAuto
                ' A POTrnAuto of 0 or less is stored as DBNull, which FillProperties reads back as
                ' 0. For example, -5 is saved as DBNull and reloads as 0.
                If mvarPOTrnAuto <= 0 Then
                    .Item("POTrnAuto") = DBNull.Value
                Else
                    .Item("POTrnAuto") = mvarPOTrnAuto
                End If
                .Item("SubTrCode") = mvarSubTrCode
                ' AcNo is written as held even when 0; because FillProperties turns DBNull into 0,
                ' a null AcNo is saved back as 0 after a load and save.
                .Item("AcNo") = mvarAcNo
                .Item("InstNo") = mvarInstNo
                .Item("InstAlpha") = mvarInstAlpha
                .Item("OldFavouring") = mvarOldFavouring
                .Item("NewFavouring") = mvarNewFavouring
                .Item("OldRemConstituentBranchCode") = mvarOldRemConstituentBranchCode
                .Item("NewRemConstituentBranchCode") = mvarNewRemConstituentBranchCode
                .Item("EntryOpr") = mvarEntryOpr
                .Item("EntryDate") = GetDateForDB(mvarEntryDate)
                .Item("EntryNode") = mvarEntryNode
                ' Negative operator and node values become 0 rather than DBNull, unlike POTrnAuto;
                ' for example, AuthoOpr -1 is saved as 0.
                If mvarAuthoOpr <= 0 Then
                    .Item("AuthoOpr") = 0
                Else
                    .Item("AuthoOpr") = mvarAuthoOpr
                End If
                .Item("AuthoDate") = GetDateForDB(mvarAuthoDate)
                If mvarAuthoNode <= 0 Then
                    .Item("AuthoNode") = 0
                Else
                    .Item("AuthoNode") = mvarAuthoNode
                End If
                ' Authorised and Status are written as held, which is how Reject's Status 9 and
                ' the Authorised flag reach the table.
                .Item("Authorised") = mvarAuthorised
                .Item("Status") = mvarStatus
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data object's result for pAutoNo even when it is empty. On False
    ''' the properties keep their old values, while rsMain no longer matches them.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Dim ResultData As Boolean = False
        Dim objData As CBSData.dHistoryOfRemitCorr
        Try
            objData = New CBSData.dHistoryOfRemitCorr
            rsMain = objData.GetRecord(pAutoNo)

            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                ResultData = True
            Else
                ' Message for a missing record; Pass and Reject test only the False return and set
                ' their own message.
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0028")
                ResultData = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
        Return ResultData
    End Function

    ''' <summary>
    ''' Saves the current properties. Update mode overwrites the row that GetRecord loaded, so
    ''' GetRecord must run first; Insert mode appends a fresh row. The return value is the data
    ''' object's save result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim ResultData As Boolean = False
        Dim objData As CBSData.dHistoryOfRemitCorr
        Try
            objData = New CBSData.dHistoryOfRemitCorr
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) replaces rsMain with the data object's result for key 0, and the
                ' new row comes from NewRow on that table, so it takes that table's columns.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            ResultData = objData.InsertUpdateRecord(rsMain)
            ' Properties are refreshed from row 0 whatever the save returned.
            FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
        Return ResultData
    End Function

    ''' <summary>
    ''' Passes the date, instrument letters and instrument number straight to the data object and
    ''' returns its answer.
    ''' </summary>
    Public Function UnAuthoRecordExistsForDD(ByVal pTrnDate As DateTime, ByVal pInstAlpha As String, ByVal pInstNo As Integer) As Boolean
        Dim ResultData As Boolean = False
        Dim objData As CBSData.dHistoryOfRemitCorr
        Try
            objData = New CBSData.dHistoryOfRemitCorr
            ResultData = objData.UnAuthoRecordExistsForDD(pTrnDate, pInstAlpha, pInstNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UnAuthoRecordExistsForDD", gModuleName)
        Finally
            objData = Nothing
        End Try
        Return ResultData
    End Function

    ''' <summary>
    ''' Same shape as the DD check, but keyed by instrument number and account number.
    ''' </summary>
    Public Function UnAuthoRecordExistsForBC(ByVal pTrnDate As DateTime, ByVal pInstNo As Integer, ByVal pAcNo As Long) As Boolean
        Dim ResultData As Boolean = False
        Dim objData As CBSData.dHistoryOfRemitCorr
        Try
            objData = New CBSData.dHistoryOfRemitCorr
            ResultData = objData.UnAuthoRecordExistsForBC(pTrnDate, pInstNo, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UnAuthoRecordExistsForBC", gModuleName)
        Finally
            objData = Nothing
        End Try
        Return ResultData
    End Function

    ''' <summary>
    ''' Returns the data object's table for the branch unchanged.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer) As DataTable
        Dim FunctionReturnValue As DataTable = Nothing
        Try
            Dim objData As New CBSData.dHistoryOfRemitCorr
            FunctionReturnValue = objData.GetUnAuthorisedList(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
        Return FunctionReturnValue
    End Function

    ''' <summary>
    ''' Authorises a correction record. It loads the record into a new instance and returns False if
    ''' the record is missing, already authorised, or entered by pSpr. Otherwise it writes
    ''' NewFavouring to the linked remittance detail row and, for BC items, to the pay order row,
    ''' then marks the history row authorised. The return value is the result of that final history
    ''' save.
    ''' </summary>
    Public Function Pass(ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim ResultData As Boolean = False
        ' Reused first for the remittance detail table and then for the pay order table.
        Dim rsTrnDetTable As DataTable = Nothing
        Dim objHistory As bHistoryOfRemitCorr
        Dim objPayOrder As CBSData.dPayOrderTransactions
        Dim objTrnRemit As CBSData.dTrnRemitDetails
        Try
            ' A separate instance is loaded, so this object's own properties and rsMain stay as
            ' they were.
            objHistory = New bHistoryOfRemitCorr
            With objHistory
                If Not .GetRecord(pAutoNo) Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0243")
                    Return False
                End If

                ' A rejected record also has Authorised = 1, so it cannot be passed afterwards.
                If .Authorised = 1 Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0238")
                    Return False
                End If

                ' The operator who entered the correction cannot be the one who authorises it.
                If .EntryOpr = pSpr Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0586")
                    Return False
                End If

                'update trn details favouring and rembranc in TrnRemitDetails
                objTrnRemit = New CBSData.dTrnRemitDetails
                ' The detail row is found by the history row's BranchCode, TrnDate and
                ' TrnRemDetAuto; if no row comes back, this step is skipped and authorisation
                ' still goes ahead.
                rsTrnDetTable = objTrnRemit.GetRecord(.BranchCode, .TrnDate, .TrnRemDetAuto)
                If Not rsTrnDetTable Is Nothing AndAlso rsTrnDetTable.Rows.Count > 0 Then

                    rsTrnDetTable.Rows(0).Item("Favouring") = .NewFavouring
                    ' A new branch code of 0, which is also what a null column loads as, leaves
                    ' the detail row's RemConstituentBranchCode unchanged.
                    If .NewRemConstituentBranchCode > 0 Then
                        rsTrnDetTable.Rows(0).Item("RemConstituentBranchCode") = .NewRemConstituentBranchCode
                    End If
                    ' The detail row is saved here, before the history row is touched.
                    objTrnRemit.InsertUpdateRecord(rsTrnDetTable)

                End If
                If Not rsTrnDetTable Is Nothing Then
                    rsTrnDetTable.Clear()
                    rsTrnDetTable.Dispose()
                    rsTrnDetTable = Nothing
                End If
                '------------------------------------------------------------------------------------------------------------
                'For PO payments and response savings directly post intermediatory entries but if an mistake is made in favouring
                'then it will be updated immediately only after Branch manager's authorisation
                'So after Authorisation update favouring in PayOrderTransactions
                If .SubTrCode.ToUpper = "BC" Then
                    objPayOrder = New CBSData.dPayOrderTransactions
                    ' The SubTrCode test ignores case; the pay order row is found by POTrnAuto,
                    ' TrnDate and BranchCode.
                    rsTrnDetTable = objPayOrder.GetRecord(.POTrnAuto, .TrnDate, .BranchCode)
                    If Not rsTrnDetTable Is Nothing AndAlso rsTrnDetTable.Rows.Count > 0 Then

                        rsTrnDetTable.Rows(0).Item("Favouring") = .NewFavouring
                        objPayOrder.InsertUpdateRecord(rsTrnDetTable)

                    End If
                    If Not rsTrnDetTable Is Nothing Then
                        rsTrnDetTable.Clear()
                        rsTrnDetTable.Dispose()
                        rsTrnDetTable = Nothing
                    End If
                End If


                '..........................................................................................................

                Dim WorkingDateAtHO As Object = .gWorkingDateOfHO()
                ' The authorisation fields are set only after both related tables have been
                ' written. AuthoDate comes from the head office working date through CDate, so a
                ' value CDate cannot convert throws here, before the history row is saved.
                .Authorised = 1
                .AuthoOpr = pSpr
                .AuthoNode = pAuthoNode
                .AuthoDate = CDate(WorkingDateAtHO)
                ' Update mode overwrites the row that GetRecord loaded into objHistory above.
                ResultData = .InsertUpdateRecord(DataUpdateEnum.Update)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            objHistory = Nothing
            objTrnRemit = Nothing
            objPayOrder = Nothing
        End Try
        Return ResultData
    End Function

    ''' <summary>
    ''' Rejects a correction with the same existence and already-authorised checks as Pass, but
    ''' changes no related table. The record is closed with Status 9 and Authorised 1, so neither
    ''' Pass nor Reject will accept it again.
    ''' </summary>
    Public Function Reject(ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim ResultData As Boolean = False
        Dim objHistory As bHistoryOfRemitCorr
        Try
            objHistory = New bHistoryOfRemitCorr
            With objHistory
                If Not .GetRecord(pAutoNo) Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0243")
                    Return False
                End If

                If .Authorised = 1 Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0238")
                    Return False
                End If

                Dim WorkingDateAtHO As Object = .gWorkingDateOfHO()
                .Status = 9
                .Authorised = 1
                .AuthoOpr = pSpr
                .AuthoNode = pAuthoNode
                .AuthoDate = CDate(WorkingDateAtHO)
                ResultData = .InsertUpdateRecord(DataUpdateEnum.Update)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        Finally
            objHistory = Nothing
        End Try
        Return ResultData
    End Function

End Class
