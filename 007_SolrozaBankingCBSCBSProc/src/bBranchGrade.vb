' Keeps one branch grade, a numeric id with a description, in step between typed properties and a
' one-row DataTable fetched through dBranchGrade, and adds validation, listing, next-id and
' existence helpers that call the data layer directly. A caller sets the properties, can check
' them with IsValid, then calls InsertUpdateRecord. For an update, the stored row should already
' be loaded by GetRecord so that RecordChanges can compare it with the new values. Updates write
' one change-history entry per changed field under a fresh correction batch id, and inserts write
' one entry for the new id.
Option Explicit On

Public Class bBranchGrade
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBranchGrade"
    Private mvarGradeId As Integer
    Private mvarGradeDesc As String

    'instance variables
    'local variable(s) to hold property value(s)
    Private rsMain As DataTable
    ''' <summary>
    ''' Filled by IsValid with the joined messages of every failed check; it is empty after a
    ''' validation that passes.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Set to True by RecordChanges when a stored field differs from its property.
    ''' </summary>
    Dim bDataChanged As Boolean          'local variable holds the data changed status
    'these are needed to update ChangeHistory.
    Public iBatchID As Integer
    ''' <summary>
    ''' CorrectedOpr and CorrectedNode are set by the caller before saving and are written as the
    ''' operator and node of every change-history entry.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer

    Public Property GradeId() As Integer
        Get
            GradeId = mvarGradeId
        End Get
        Set(ByVal Value As Integer)
            mvarGradeId = Value
        End Set
    End Property

    Public Property GradeDesc() As String
        Get
            GradeDesc = mvarGradeDesc
        End Get
        Set(ByVal Value As String)
            mvarGradeDesc = Value
        End Set
    End Property
    '
    '   set property vars to db values here
    '
    Private Sub FillProperties()
        Dim dr As DataRow
        Dim mRow As Integer

        Try
            mRow = 0
            With rsMain
                ' Only row 0 is read. A DBNull id becomes 0 and a DBNull description becomes an
                ' empty string.
                Me.GradeId = CInt(IIf(IsDBNull(.Rows(mRow)("GradeId")) = True, 0, .Rows(mRow)("GradeId")))
                Me.GradeDesc = CStr(IIf(IsDBNull(.Rows(mRow)("GradeDesc")) = True, "", .Rows(mRow)("GradeDesc")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    '
    'Saves all data to db here
    '
    Private Sub FillRs()
        Dim mRow As Integer

        Try
            mRow = 0
            With rsMain
                ' A zero id and an empty description are stored as DBNull, the reverse of how
                ' FillProperties reads them back.
                .Rows(mRow)("GradeId") = IIf(Me.GradeId = 0, DBNull.Value, Me.GradeId)
                .Rows(mRow)("GradeDesc") = IIf(Me.GradeDesc = "", DBNull.Value, Me.GradeDesc)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    '
    'return one record in the properties here, given the immutable primary key
    '
    Public Function GetRecord(ByRef pGradeId As Short) As Boolean
        Dim dBranchGrade As Solroza.Banking.CBS.CBSData.dBranchGrade
        Dim strerror As String = ""
        Try
            dBranchGrade = New Solroza.Banking.CBS.CBSData.dBranchGrade

            ' The data layer's error text is not checked. Success depends only on at least one row
            ' coming back; with none, the properties keep their previous values.
            rsMain = dBranchGrade.GetRecord(pGradeId, strerror)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
                Exit Function
            End If

            dBranchGrade = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function
    '
    'Save one record to the db here, either insert or update
    '
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dBranchGrade As Solroza.Banking.CBS.CBSData.dBranchGrade
        Dim dr As DataRow


        Try
            dBranchGrade = New Solroza.Banking.CBS.CBSData.dBranchGrade
            ' When nothing has been loaded, whatever GetRecord returns for the current GradeId
            ' becomes rsMain.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Me.GetRecord(Me.GradeId)
            End If
            ' For an insert of an id not yet stored, the fetched table is empty, so the added row
            ' is row 0, the one FillRs fills. For an update, RecordChanges has to run before
            ' FillRs, while row 0 still holds the stored values to compare against.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = dBranchGrade.InsertUpdateRecord(rsMain)

            ' After an insert, a single history entry for the new GradeId is written through the
            ' inherited ADDChangeHistory, using module 9999.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ADDChangeHistory(9999, "BranchGrade", "GradeId", Me.GradeId, "New GradeId " & Me.GradeId, Me.GradeId, 0, Me.CorrectedOpr, Me.CorrectedOpr _
                                              , 1, Me.CorrectedNode, Me.GradeId, 0, Nothing, Nothing, 0)
            End If
            dBranchGrade = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

   
    Public Function GetList() As DataTable
        Try

            Return New Solroza.Banking.CBS.CBSData.dBranchGrade().GetList()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function AutoNo() As Integer
        Dim dBranchGrade As Solroza.Banking.CBS.CBSData.dBranchGrade
        Try
            dBranchGrade = New Solroza.Banking.CBS.CBSData.dBranchGrade
            AutoNo = dBranchGrade.AutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            dBranchGrade = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses its own data object, so rsMain and the properties stay as they were. It returns True
    ''' only when the lookup gives a table with at least one row.
    ''' </summary>
    Public Function IsExisting(ByVal pGradeId As Short) As Boolean
        Dim rs As DataTable
        Try
            Dim db As New Solroza.Banking.CBS.CBSData.dBranchGrade

            rs = db.GetRecord(pGradeId, "")
            If rs Is Nothing Then
                Return False
            Else
                If rs.Rows.Count = 0 Then
                    Return False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsExisting", gModuleName)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Both checks always run. For example, a GradeId of 0 with a description of three spaces puts
    ''' both messages in ErrorStr and returns False.
    ''' </summary>
    Public Function IsValid() As Boolean
        IsValid = True
        ErrorStr = ""
        Try
            If Me.GradeId = 0 Then
                ErrorStr = ErrorStr & Me.GetBusinessMessage(BusinessResource.CommonResource, "Msg0109")
                IsValid = False
            End If

            If String.IsNullOrEmpty(Me.GradeDesc) OrElse Me.GradeDesc.Trim() = "" Then
                ErrorStr = ErrorStr & Me.GetBusinessMessage(BusinessResource.CommonResource, "Msg0110")
                IsValid = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
    Private Sub RecordChanges()
        Dim dtMax As Object
        Dim bChangeHistory As bChangeHistory
        Dim intModuleId As Short
        'these values come from the DB
        Dim strOldDescr As String
        Dim mOldGradeId As Integer

        Try
            intModuleId = 9999
            dtMax = Me.FetchWorkingDate(intModuleId)
            ' A new batch id is drawn for every update, even when no field turns out to differ,
            ' and it replaces any value the caller put in iBatchID.
            iBatchID = Me.GetCorrectionBatchID()
            'local variable 'rs is set to the current DataTable object in the current Class module by reference!
            With rsMain
                'fetch this using the getrecord object
                mOldGradeId = IIf(IsDBNull(.Rows(0)("GradeId")) = True, 0, .Rows(0)("GradeId"))
                strOldDescr = IIf(IsDBNull(.Rows(0)("GradeDesc")) = True, "", .Rows(0)("GradeDesc"))

                bChangeHistory = New bChangeHistory

                'compare every field in the DataTable with the corresponding property and record changes
                If mOldGradeId <> Me.GradeId Then
                    Me.bDataChanged = True
                    Call bChangeHistory.AddChanges(intModuleId, iBatchID, "BranchGrade", "GradeId", mOldGradeId, "Old GradeId : " & mOldGradeId, Me.GradeId, "New GradeId : " & Me.GradeId, Me.GradeId, 0, dtMax, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, Me.GradeId, 0, Nothing, Nothing)
                End If

                ' Example: a stored GradeDesc of "Grade A" and a property value of "Grade B" give
                ' one entry with old "Grade A" and new "Grade B", recorded under the current
                ' GradeId.
                If strOldDescr <> Me.GradeDesc Then
                    Me.bDataChanged = True
                    Call bChangeHistory.AddChanges(intModuleId, iBatchID, "BranchGrade", "GradeDesc", strOldDescr, "Old GradeDesc : " & strOldDescr, Me.GradeDesc, "New GradeDesc : " & Me.GradeDesc, Me.GradeId, 0, dtMax, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, Me.GradeId, 0, Nothing, Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Takes the next BatchId from the running-number sequence, so each call uses up one number.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim bRunningNumbers As New bRunningNumbers
        Try
            GetCorrectionBatchID = bRunningNumbers.NextNumber(Enums.EnumClass.RunningNumbersEnum.BatchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function

End Class
