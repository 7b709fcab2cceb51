Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Holds one scheme master row (Code, Description). rsMain keeps the table read by GetRecord,
''' so a later InsertUpdateRecord writes back into that same table instead of starting a new
''' one.
''' </summary>
Public Class bIntRatePickMaster : Inherits BusinessCommon
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntRatePickMaster"
    Private mvarCode As String 'local copy
    Private mvarDescription As String 'local copy
    Private rsMain As DataTable
    Private dr As DataRow
    Public Property Code() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Code
            Code = mvarCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Code = 5
            mvarCode = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Description
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Description = 5
            mvarDescription = Value
        End Set
    End Property
    Private Sub FillProperties()
        Try
            ' DBNull columns are read as empty strings, so callers never see DBNull. FillRs
            ' turns empty strings back into DBNull, so an empty value round-trips as NULL.
            Code = IIf(IsDBNull(rsMain.Rows(0)("Code")), "", rsMain.Rows(0)("Code"))
            Description = IIf(IsDBNull(rsMain.Rows(0)("Description")), "", rsMain.Rows(0)("Description"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' An empty Code or Description is stored as DBNull, never as an empty string.
            dr("Code") = IIf(Code = "", DBNull.Value, Code)
            dr("Description") = IIf(Description = "", DBNull.Value, Description)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    Public Function GetRecord(ByRef PrimKey As String) As Boolean
        Dim objData As CBSData.dIntRatePickMaster

        Try


            objData = New CBSData.dIntRatePickMaster
            rsMain = objData.GetRecord(PrimKey)
            ' When no row matches, this returns False and leaves the properties at their
            ' previous values.
            If rsMain.Rows.Count > 0 Then
                FillProperties()

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim blnSucceed As Boolean
        Dim objData As CBSData.dIntRatePickMaster
        Try
            objData = New CBSData.dIntRatePickMaster
            ' With nothing loaded yet, GetRecord(-1) is used only for the table it leaves in
            ' rsMain. The new row has to be added before FillRs, which writes into Rows(0).
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                GetRecord(-1)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            blnSucceed = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
            If blnSucceed Then
            End If
            Return blnSucceed
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

End Class
