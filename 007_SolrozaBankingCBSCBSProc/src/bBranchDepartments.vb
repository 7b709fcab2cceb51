Option Explicit On

''' <summary>
''' Holds one BranchDepartments row, keyed by Code and BranchCode, in properties. On update it logs
''' a change to Descr in the change history before saving.
''' </summary>
Public Class bBranchDepartments : Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBranchDepartments"

    Dim mvarCode As Integer
    Dim mvarDescr As String
    Dim mvarBranchCode As Integer
    Public Operator_Renamed As Integer
    Public NodeId As Integer
    'local variable(s) to hold property value(s)
    Private rsMain As DataTable            'local variable which holds one record - used in most methods


    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)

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
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)

            mvarBranchCode = Value

        End Set
    End Property
    '
    '   set property vars to db values here
    '
    Private Sub FillProperties()

        Dim dr As DataRow
        Dim mRow As Integer

        mRow = 0
        ' Only row 0 is read. GetRecord calls this only after it has checked that the table has
        ' rows.
        dr = rsMain.Rows(mRow)

        ' DBNull columns become 0 or "", so the properties never hold DBNull.
        Code = IIf(IsDBNull(dr("Code")) = True, 0, dr("Code"))
        Descr = IIf(IsDBNull(dr("Descr")) = True, "", dr("Descr"))
        BranchCode = IIf(IsDBNull(dr("BranchCode")) = True, 0, dr("BranchCode"))

    End Sub
    '
    'Saves all data to db here
    '
    Private Sub FillRs()

        Dim mRow As Integer
        Dim dr As DataRow

        mRow = 0
        dr = rsMain.Rows(mRow)

        dr("Code") = Me.Code
        ' An empty Descr is saved as DBNull. It reads back as "", so empty and NULL mean the same
        ' here.
        dr("Descr") = IIf(Descr = "", DBNull.Value, Descr)
        dr("BranchCode") = Me.BranchCode

    End Sub
    '
    'return one record in the properties here, given the immutable primary key
    '
    Public Function GetRecord(ByVal pCode As Integer, ByVal pBranchCode As Integer) As Boolean

        Dim dBranchDepartments As Solroza.Banking.CBS.CBSData.dBranchDepartments
        Dim strError As String = ""

        Try
            dBranchDepartments = New Solroza.Banking.CBS.CBSData.dBranchDepartments

            ' If no table or no row comes back, the result stays False and the properties keep
            ' their earlier values.
            rsMain = dBranchDepartments.GetRecord(pCode, pBranchCode, strError)

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dBranchDepartments = Nothing
        End Try
    End Function
    '
    'Save one record to the db here, either insert or update
    '
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dBranchDepartments As Solroza.Banking.CBS.CBSData.dBranchDepartments
        Try
            dBranchDepartments = New Solroza.Banking.CBS.CBSData.dBranchDepartments
            ' Or evaluates both sides. The lookup with key 0/0 replaces rsMain and supplies the
            ' column layout, and a blank row is then added for FillRs to fill.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Me.GetRecord(0, 0)
                rsMain.Rows.Add(rsMain.NewRow)
            Else
                ' This must run before FillRs. RecordChanges compares the values still in rsMain,
                ' as loaded, with the properties. After FillRs they would match and nothing would
                ' be logged.
                Call Me.RecordChanges()
            End If
            Call Me.FillRs()
            InsertUpdateRecord = dBranchDepartments.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dBranchDepartments = Nothing
        End Try
    End Function

    Private Sub RecordChanges()
        Dim bDataChanged As Boolean
        Dim dr As DataRow
        Dim dtMax As Object
        Dim mRow As Integer
        Dim lngCorrectionBatchId As Integer
        Dim bChangeHistory As bChangeHistory
        Dim strOldDescr As String

        'Batch ids for modifications come from this
        Const AutoBatchId = -4
        Const iModuleId As Integer = 9999

        Try
            dtMax = Me.FetchWorkingDate(iModuleId) 'the constant passed represents the Module

            Dim bRunningNumbers As New bRunningNumbers
            ' A fresh batch id is drawn on every update, even when Descr has not changed.
            lngCorrectionBatchId = bRunningNumbers.NextNumber(Enums.EnumClass.RunningNumbersEnum.BatchId)

            'local variable 'rs is set to the current DataTable object in the current Class module by reference!
            With rsMain
                ' A NULL old value is read as "", as in FillProperties, so saving "" over NULL is
                ' not logged.
                strOldDescr = IIf(IsDBNull(.Rows(0)("Descr")) = True, "", .Rows(0)("Descr"))
                'compare every field in the DataTable with the corresponding property and record changes
                bChangeHistory = New bChangeHistory
                'compare every field in the DataTable with the corresponding property and record changes
                If strOldDescr <> Me.Descr Then
                    bDataChanged = True
                    ' Old and new values are passed both raw and as labelled text.
                    ' Operator_Renamed fills both operator arguments, and Code and BranchCode are
                    ' passed as the record's key.
                    Call bChangeHistory.AddChanges(iModuleId, lngCorrectionBatchId, "BranchDepartments", "Descr", strOldDescr, "Old Descr: " & strOldDescr, Me.Descr, "New Descr: " & Me.Descr, 0, 0, dtMax, Me.Operator_Renamed, Me.Operator_Renamed, 1, NodeId, DBNull.Value, Me.mvarCode, mvarBranchCode, 0, Nothing)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    Public Function GetBranchDepartmentList(ByVal pBranchCode As Integer) As DataTable
        Dim dBranchDepartments As Solroza.Banking.CBS.CBSData.dBranchDepartments
        Try
            dBranchDepartments = New Solroza.Banking.CBS.CBSData.dBranchDepartments

            Return dBranchDepartments.GetBranchDepartmentList(pBranchCode)


        Catch ex As Exception
            ' Errors are not rethrown here. The value from LANVOVEXError is discarded and the caller
            ' gets Nothing.
            LANVOVEXError(ex, "GetBranchDepartmentList", gModuleName)
            Return Nothing
        Finally
            dBranchDepartments = Nothing
        End Try
    End Function
End Class
