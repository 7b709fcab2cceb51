' Holds one record's integer key, master ID and two binary sides, moving them between private
' fields and the first row of a DataTable held in rsMain. GetRecordByAuto fetches that table
' through dctsimgdetails and copies row 0 into the fields. InsertUpdateRecord copies the fields
' into row 0, hands the table to dctsimgdetails, then reads row 0 back into the fields. Every
' failure is rethrown through LANVOVEXError, tagged with the method name and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bctsimgdetails
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bctsimgdetails"

    Public ErrorStr As String
    Private mvarAuto As Integer
    Private mvarMasterID As Integer
    ''' <summary>
    ''' Loads set this to a byte array or Nothing, but the setter accepts any object, and FillRs
    ''' writes whatever is stored here into the row.
    ''' </summary>
    Private mvarFrontSide As Object
    Private mvarBackSide As Object

    ''' <summary>
    ''' Shared by both public methods. FillProperties and FillRs read and write row 0, so the table
    ''' must hold at least one row before either is called.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property MasterID() As Integer
        Get
            MasterID = mvarMasterID
        End Get
        Set(ByVal Value As Integer)
            mvarMasterID = Value
        End Set
    End Property

    Public Property FrontSide() As Object
        Get
            FrontSide = mvarFrontSide
        End Get
        Set(ByVal Value As Object)
            mvarFrontSide = Value
        End Set
    End Property

    Public Property BackSide() As Object
        Get
            BackSide = mvarBackSide
        End Get
        Set(ByVal Value As Object)
            mvarBackSide = Value
        End Set
    End Property

    Private Sub FillProperties()
        Dim ds As DataTable
        Try
            ds = rsMain
            ' A database null becomes 0. FillRs turns 0 back into null, so a stored 0 and a null
            ' key look the same after a save.
            mvarAuto = CInt(IIf(IsDBNull(ds.Rows(0).Item("Auto")), 0, ds.Rows(0).Item("Auto")))
            mvarMasterID = CInt(IIf(IsDBNull(ds.Rows(0).Item("MasterID")), 0, ds.Rows(0).Item("MasterID")))
            If Not IsDBNull(rsMain.Rows(0).Item("FrontSide")) Then
                ' The column must hold a byte array, or the cast fails and is rethrown through
                ' LANVOVEXError.
                FrontSide = CType(rsMain.Rows(0).Item("FrontSide"), Byte())
            Else
                FrontSide = Nothing
            End If
            If Not IsDBNull(rsMain.Rows(0).Item("BackSide")) Then
                BackSide = CType(rsMain.Rows(0).Item("BackSide"), Byte())
            Else
                BackSide = Nothing
            End If
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Dim ds As DataTable
        Try
            ds = rsMain
            ' Writing 0 as null means an Auto of 0, for example a new record, is stored as null
            ' rather than as a zero key.
            ds.Rows(0).Item("Auto") = IIf(mvarAuto = 0, DBNull.Value, mvarAuto)
            ds.Rows(0).Item("MasterID") = IIf(mvarMasterID = 0, DBNull.Value, mvarMasterID)
            ' Nothing is stored as DBNull, which mirrors the load, so a missing image stays null
            ' across a save.
            If IsNothing(mvarFrontSide) Then
                ds.Rows(0).Item("FrontSide") = DBNull.Value
            Else
                ds.Rows(0).Item("FrontSide") = mvarFrontSide
            End If
            If IsNothing(mvarBackSide) Then
                ds.Rows(0).Item("BackSide") = DBNull.Value
            Else
                ds.Rows(0).Item("BackSide") = mvarBackSide
            End If
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean
        Dim lData As dctsimgdetails
        GetRecordByAuto = False
        Try
            lData = New dctsimgdetails
            ' rsMain is replaced here even when no row comes back. In that case the fields keep
            ' their earlier values and the method returns False.
            rsMain = lData.GetRecordByAuto(pAutoNo)
            If (rsMain.Rows.Count > 0) Then
                FillProperties()
                GetRecordByAuto = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            lData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lSuccess As Boolean
        Dim lData As dctsimgdetails
        Try
            lData = New dctsimgdetails
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The Boolean result is ignored; only the table it leaves in rsMain is used, and
                ' an empty row is appended to it.
                GetRecordByAuto(-1)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            lSuccess = lData.InsertUpdateRecord(rsMain)
            ' Re-reading row 0 after the save copies any values the data layer wrote into the
            ' table back into the properties.
            FillProperties()
            InsertUpdateRecord = lSuccess

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lData = Nothing
        End Try
    End Function
End Class
