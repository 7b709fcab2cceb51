' Forwards alternate-Friday grid reads, inserts or updates, and deletions to the data layer,
' returning its results unchanged.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData.dAltFriday
''' <summary>
''' Business wrapper for the alternate Friday date settings. Each call uses a new dAltFriday and
''' rethrows failures through LANVOVEXError.
''' </summary>
Public Class bAltFriday
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAltFriday" 'Module Name

    Public Function FillFridayDateGrid(Optional ByVal BaseDate As Object = Nothing) As DataTable
        Try
            Dim objAltFriday As New Solroza.Banking.CBS.CBSData.dAltFriday
            ' With no BaseDate, the parameterless overload is called so the data layer's own
            ' default applies; any other value goes to the overload that takes an argument.
            If IsNothing(BaseDate) Then
                Return objAltFriday.FillFridayDateGrid()
            Else
                Return objAltFriday.FillFridayDateGrid(BaseDate)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillFridayDateGrid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The three dates are Integers, not Date values, and are passed on exactly as the caller
    ''' supplies them.
    ''' </summary>
    Public Function InsertUpdateData(ByVal nBASEDate As Integer, ByVal nFromDate As Integer, ByVal nToDate As Integer, ByVal nAmount As Double) As Boolean
        Try
            Dim objAltFriday As New Solroza.Banking.CBS.CBSData.dAltFriday
            Return objAltFriday.InsertUpdateData(nBASEDate, nFromDate, nToDate, nAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateData", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' mP1 is an untyped Object; with Option Strict Off it is forwarded without conversion.
    ''' </summary>
    Public Function DeleteBaseFriday(ByVal mP1 As Object) As Boolean
        Try
            Dim objAltFriday As New Solroza.Banking.CBS.CBSData.dAltFriday
            Return objAltFriday.DeleteBaseFriday(mP1)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBaseFriday", gModuleName)
        End Try
    End Function

End Class
