Imports System.Data.SqlClient
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Business object for one scanned cheque record, looked up by Auto, TrnDate and BranchCode. The
''' front and back images are copied between the properties and the row as whole strings.
''' </summary>
Public Class bIWChqImage
    Inherits BusinessCommon

    'Declaration part
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIWChqImage"

    Private mvarAuto As Integer
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarFrontSide As Object
    Private mvarBackSide As Object
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property FrontSide() As Object
        Get
            FrontSide = mvarFrontSide
        End Get
        Set(ByVal value As Object)
            mvarFrontSide = value
        End Set
    End Property
    Public Property BackSide() As Object
        Get
            BackSide = mvarBackSide
        End Get
        Set(ByVal value As Object)
            mvarBackSide = value
        End Set
    End Property
    Private Sub FillProperties()
        'Purpose : This function will set the values from rs to all properties
        Try

            ' A null Auto or BranchCode becomes 0, and a null TrnDate stays DBNull.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")) = True, 0, rsMain.Rows(0).Item("Auto"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")) = True, DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")) = True, 0, rsMain.Rows(0).Item("BranchCode"))
            FillImageFromRS(mvarFrontSide, 1)
            FillImageFromRS(mvarBackSide, 2)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    Private Sub FillRs()
        'Purpose : This function will set the values from properties to rs
        Try

            dr = rsMain.Rows(0)
            ' Zero is written back as DBNull, the reverse of FillProperties, so 0 and null count
            ' as the same value for Auto and BranchCode.
            dr("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
            dr("TrnDate") = TrnDate
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            FillRsWithImages(mvarFrontSide, 1)
            FillRsWithImages(mvarBackSide, 2)
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer) As Boolean
        'Purpose : This function will get the data
        'Inputs  : It takes the key field values
        'Outputs : If Function returns true then sucessful. The data is in respective properites
        '          If Function returns false, then there is error. Properties data is to be ignored
        Dim dbRecord As dIWChqImage
        Try
            dbRecord = New dIWChqImage
            rsMain = dbRecord.GetRecord(pAuto, pTrnDate, pBranchCode, Nothing)
            ' False is returned only when no row matches, and the properties then keep their
            ' earlier values. Errors are rethrown through LANVOVEXError rather than returned as False.
            If rsMain.Rows.Count = 0 Then Exit Function
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        'Purpose : This function will Insert/update the data
        'Inputs  : It takes the key field values
        'Outputs : If Function returns true then sucessful. The data is in respective properites
        '          If Function returns false, then there is error. Properties data is to be ignored
        Dim dbRecord As dIWChqImage
        Try
            dbRecord = New dIWChqImage
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord with Auto 0 reloads rsMain from the data layer before a new row is
                ' added. FillRs writes into Rows(0), so the added row is the one filled only when
                ' that lookup returns no rows.
                GetRecord(0, mvarTrnDate, mvarBranchCode)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            InsertUpdateRecord = dbRecord.InsertUpdateRecord(rsMain)
            ' Properties are refreshed from the row only after a successful save.
            If InsertUpdateRecord Then
                FillProperties()
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function

    Private Sub FillRsWithImages(ByRef myImage As Object, ByVal ImageType As Short)
        Try
            ' A null, missing or empty image leaves the column as it is.
            If IsDBNull(myImage) Or IsNothing(myImage) OrElse Len(myImage) = 0 Then
                Exit Sub
            End If
            If ImageType = 1 Then
                rsMain.Rows(0).Item("FrontSide") = CStr(myImage)
            ElseIf ImageType = 2 Then
                rsMain.Rows(0).Item("BackSide") = CStr(myImage)
            End If
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRsWithImages", g_modName)
        End Try
    End Sub

    Private Sub FillImageFromRS(ByRef myImage As Object, ByVal ImageType As Short)
        Try
            ' Side 1 is FrontSide and side 2 is BackSide. Any other number gives an empty string.
            If ImageType = 1 Then
                If IsDBNull(rsMain.Rows(0).Item("FrontSide")) Then
                    myImage = DBNull.Value
                    Exit Sub
                End If
                myImage = CStr(rsMain.Rows(0).Item("FrontSide"))
            ElseIf ImageType = 2 Then
                If IsDBNull(rsMain.Rows(0).Item("BackSide")) Then
                    myImage = DBNull.Value
                    Exit Sub
                End If
                myImage = CStr(rsMain.Rows(0).Item("BackSide"))
            Else
                myImage = ""
            End If
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillValuesFromRS", g_modName)
        End Try
    End Sub

End Class
