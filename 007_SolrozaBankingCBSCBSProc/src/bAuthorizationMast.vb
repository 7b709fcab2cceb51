' Passes authorization-master requests to a new dAuthorizationMast on each call. The requests are
' the authorization list for a category, reject-reason lookups and mappings keyed by program id,
' removal of earlier rejection records, and saving an edited table. Apart from the module name, no
' fields are kept, so the methods share no state and can be called in any order.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Thin wrapper over dAuthorizationMast. Each call creates a new data object and passes arguments
''' and results through unchanged. Errors are rethrown via LANVOVEXError with the module name.
''' </summary>
Public Class bAuthorizationMast
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAuthorizationMast"

    Public Function UpdateRecord(ByVal dt As DataTable) As Boolean
        Try
            ' Any failure, including one inside the data layer, leaves as a rethrown exception, so
            ' a False result only comes from dAuthorizationMast itself.
            UpdateRecord = False
            Dim odButtons As New dAuthorizationMast
            UpdateRecord = odButtons.UpdateRecord(dt)
            odButtons = Nothing
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateRecord", gModuleName)
        End Try
    End Function


    Public Function AuthorizationListRecord(ByVal Category As Int64) As DataTable
        Try
            Dim odButtons As New dAuthorizationMast
            AuthorizationListRecord = odButtons.AuthorizationListRecord(Category)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The flag is forwarded even at its default of False, so the filtering to reject reasons is
    ''' decided entirely in dAuthorizationMast.
    ''' </summary>
    Public Function GetRecord(Optional ByVal OnlyRejectReason As Boolean = False) As DataTable
        Try
            Dim odAuthorizationMast As New dAuthorizationMast
            GetRecord = odAuthorizationMast.GetRecord(OnlyRejectReason)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function GetRejectionReasonRecord(ByVal Progid As Int64) As DataTable
        Try
            Dim odAuthorizationMast As New dAuthorizationMast
            GetRejectionReasonRecord = odAuthorizationMast.GetRejectionReasonRecord(Progid)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRejectionReasonRecord", gModuleName)
        End Try
    End Function
    Public Function GetRejectionReasonMapping(ByVal ProgId As Int64) As DataTable
        Try
            Dim odAuthorizationMast As New dAuthorizationMast
            GetRejectionReasonMapping = odAuthorizationMast.GetRejectionReasonMapping(ProgId)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRejectionReasonMapping", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Nothing is returned; a failed delete shows up only as an exception.
    ''' </summary>
    Public Sub DeletePreviousRejectionRecord(ByVal ProgId As Int64)
        Try
            Dim odAuthorizationMast As New dAuthorizationMast
            Call odAuthorizationMast.DeletePreviousRejectionRecord(ProgId)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRejectionReasonMapping", gModuleName)
        End Try
    End Sub

End Class
