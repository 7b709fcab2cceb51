' Loads, edits and saves a single balance-sheet final-group record by copying values between typed
' properties and the first row of the DataTable held in rsMain. GetRecord or GetRecordByAuto fill
' rsMain from the data layer and then copy row 0 into the properties. InsertUpdateRecord writes
' the properties back into row 0 and hands the whole table to the data layer. Each method creates
' its own data-layer object, so rsMain and the property fields are the only state kept between
' calls. The list, code, index and remove methods pass their arguments straight to the data layer
' and return its result.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass


''' <summary>
''' Business object for one final group under a sub-group and group. It follows the same pattern as
''' the sub-group class: properties mirror row 0 of rsMain, and errors are wrapped by LANVOVEXError and
''' rethrown.
''' </summary>
Public Class bBalanceSheetFinalGroup
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError along with the method name, so a wrapped error records
    ''' which class it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBalanceSheetFinalGroup"


#Region "Private Variable"
    Private mvarAuto As Long
    Private mvarSubGroupCode As Long
    Private mvarFinalGroupCode As Long
    Private mvarDescr As String
    Private mvarIndexID As Long
    Private mvarGroupID As Long

    ''' <summary>
    ''' Holds the table from the last load, or the one fetched during InsertUpdateRecord; both fill
    ''' routines read or write only Rows(0), so any further rows are never touched here.
    ''' </summary>
    Private rsMain As DataTable
#End Region

#Region "Public Property"
    Public Property Auto() As Long
        Get
            Return CType(mvarAuto, Long)
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property


    Public Property SubGroupCode() As Long
        Get
            Return CType(mvarSubGroupCode, Long)
        End Get
        Set(ByVal Value As Long)
            mvarSubGroupCode = Value
        End Set
    End Property


    Public Property FinalGroupCode() As Long
        Get
            Return CType(mvarFinalGroupCode, Long)
        End Get
        Set(ByVal Value As Long)
            mvarFinalGroupCode = Value
        End Set
    End Property


    Public Property Descr() As String
        Get
            Return CType(mvarDescr, String)
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property


    Public Property IndexID() As Long
        Get
            Return CType(mvarIndexID, Long)
        End Get
        Set(ByVal Value As Long)
            mvarIndexID = Value
        End Set
    End Property

    Public Property GroupID() As Long
        Get
            Return CType(mvarGroupID, Long)
        End Get
        Set(ByVal Value As Long)
            mvarGroupID = Value
        End Set
    End Property

#End Region

#Region "Property Fill Functions"


    ''' <summary>
    ''' Turns each DBNull into 0, or into an empty string for Descr, so a loaded null and a stored
    ''' zero look the same afterwards. Needs at least one row in rsMain; with none, Rows(0) raises
    ''' and the error is wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.Auto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))

                Me.FinalGroupCode = IIf(IsDBNull(.Rows(0)("FinalGroupCode")), 0, .Rows(0)("FinalGroupCode"))

                Me.SubGroupCode = IIf(IsDBNull(.Rows(0)("SubGroupCode")), 0, .Rows(0)("SubGroupCode"))

                Me.GroupID = IIf(IsDBNull(.Rows(0)("GroupID")), 0, .Rows(0)("GroupID"))

                Me.Descr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))

                Me.IndexID = IIf(IsDBNull(.Rows(0)("IndexID")), 0, .Rows(0)("IndexID"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse mapping: 0 and an empty Descr become DBNull. For example, IndexID 0 is
    ''' saved as null and reads back as 0. Auto is not written, so a new row keeps its column
    ''' default and a loaded row keeps its loaded value.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("FinalGroupCode") = IIf(Me.FinalGroupCode = 0, DBNull.Value, Me.FinalGroupCode)

                .Rows(0)("SubGroupCode") = IIf(Me.SubGroupCode = 0, DBNull.Value, Me.SubGroupCode)

                .Rows(0)("GroupID") = IIf(Me.GroupID = 0, DBNull.Value, Me.GroupID)

                .Rows(0)("Descr") = IIf(Me.Descr = "", DBNull.Value, Me.Descr)

                .Rows(0)("IndexID") = IIf(Me.IndexID = 0, DBNull.Value, Me.IndexID)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region
#Region "DB Fill Function"

    ''' <summary>
    ''' Returns True only when the data layer returned a row and the properties were filled from it.
    ''' </summary>
    Public Function GetRecord(ByVal pGroupId As Long, ByVal pSubGroupCode As Long, ByVal pMainGroupID As Long, Optional ByVal sQuery As Object = Nothing) As Boolean
        Dim ds As dBalanceSheetFinalGroup

        Try
            ds = New dBalanceSheetFinalGroup
            rsMain = ds.GetRecord(pGroupId, pSubGroupCode, pMainGroupID, "")
            ' A nonzero row count converts to True. With no rows, the properties keep their old
            ' values, rsMain keeps the empty table and the function returns its default False.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as GetRecord, but the lookup is keyed by the Auto value instead of the
    ''' three codes.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Long, Optional ByVal sQuery As Object = Nothing) As Boolean
        Dim ds As dBalanceSheetFinalGroup

        Try
            ds = New dBalanceSheetFinalGroup
            rsMain = ds.GetRecordByAuto(pAuto, "")
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim bStatus As Boolean
        Dim ds As dBalanceSheetFinalGroup

        Try
            ds = New dBalanceSheetFinalGroup
            ' With no earlier load, rsMain is fetched using the current FinalGroupCode,
            ' SubGroupCode and GroupID in the data layer's three key positions. This gives the
            ' table its columns and, for an update, the row to change.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                rsMain = ds.GetRecord(Me.FinalGroupCode, Me.SubGroupCode, Me.GroupID, "")
            End If

            ' In update mode no row is added, so rsMain must already hold a row. On an empty table
            ' FillRs raises and the error is rethrown.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim NewRow As DataRow
                ' FillRs writes row 0, so this new row is placed first and any loaded row
                ' is left as it was.
                NewRow = rsMain.NewRow
                rsMain.Rows.InsertAt(NewRow, 0)
            End If
            FillRs()
            ' The whole table goes to the data layer, not just row 0, and its status becomes the
            ' return value.
            bStatus = ds.InsertUpdateRecord(rsMain)
            ds = Nothing
            If bStatus = True Then
            End If
            Return bStatus
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves a table built by the caller straight through the data layer. It bypasses rsMain and
    ''' the properties entirely.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bStatus As Boolean
        Dim ds As dBalanceSheetFinalGroup
        Try
            ds = New dBalanceSheetFinalGroup
            bStatus = ds.InsertUpdateRecord(dt)
            ds = Nothing
            If bStatus = True Then
            End If
            Return bStatus
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function GetList(ByVal pGroupId As Long, ByVal pMainGroup As Long) As DataTable
        Dim ds As dBalanceSheetFinalGroup

        Try
            ds = New dBalanceSheetFinalGroup
            Return ds.GetList(pGroupId, pMainGroup)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The code only comes back to the caller; it is not stored on this object, so FinalGroupCode
    ''' stays as it was.
    ''' </summary>
    Public Function GetNextCode(ByVal pGroupId As Long) As Long
        Dim ds As dBalanceSheetFinalGroup
        Try
            ds = New dBalanceSheetFinalGroup
            Return ds.GetNextCode(pGroupId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function RemoveAllIndex(ByVal pSubgroupCode As Long) As Boolean
        Dim ds As dBalanceSheetFinalGroup
        Try
            ds = New dBalanceSheetFinalGroup
            RemoveAllIndex = ds.RemoveAllIndex(pSubgroupCode)
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The final-group code is taken as Integer while the property is Long. A Long beyond the
    ''' Integer range fails to convert when it is passed in.
    ''' </summary>
    Public Function RemoveRecord(ByVal pFinalGroupCode As Integer, ByVal pSubgroupCode As Long) As Boolean
        Dim ds As dBalanceSheetFinalGroup
        Try
            ds = New dBalanceSheetFinalGroup
            RemoveRecord = ds.RemoveRecord(pFinalGroupCode, pSubgroupCode)
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

#End Region

End Class
