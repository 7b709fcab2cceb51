' Forwards requests for lists of records awaiting authorisation, and for counts of such records,
' to a new dAuthorisation object on each call. The caller's blnSectionWise setting is copied onto
' that data object before the list is fetched. Any exception from the data layer is rethrown as
' the result of LANVOVEXError, given the exception, the method name and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bAuthorisation
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAuthorisation"
    Public blnSectionWise As Boolean = False
    ''' <summary>
    ''' Each of iNodeID, RecordNo and iClgType is either passed on or left out, depending on whether
    ''' it is Nothing, which gives eight calls. A left-out argument takes dAuthorisation's own
    ''' declared default rather than an explicit Nothing. For example, iNodeID = 5, RecordNo =
    ''' Nothing and iClgType = 2 reach the call that passes the node and the clearing type but
    ''' leaves out the record number.
    ''' </summary>
    Public Function GetList(ByRef BranchID As Integer, ByRef AuthoId As AuthoIDEnum, Optional ByRef iNodeID As Object = Nothing, Optional ByRef RecordNo As Object = Nothing, Optional ByRef iClgType As Object = Nothing, Optional ByVal UserCurrency As String = "", Optional ByVal pSpr As Integer = 0, Optional ByVal pOrderBy As Integer = 0, Optional ByVal pCFAAccount As Boolean = False, Optional ByVal pCrDrInd As Short = 0, Optional ByVal showPostTrn As Short = 0) As DataTable
        Try
            Dim AuthoData As New dAuthorisation
            ' The flag is read only here, when the data object is created, so changing
            ' blnSectionWise later affects only later calls.
            AuthoData.blnSectionWise = blnSectionWise
            If IsNothing(iNodeID) Then
                If IsNothing(RecordNo) Then
                    If IsNothing(iClgType) Then
                        GetList = AuthoData.GetList(BranchID, AuthoId, , , , UserCurrency, pSpr, pOrderBy, pCFAAccount, pCrDrInd, showPostTrn)
                    Else
                        GetList = AuthoData.GetList(BranchID, AuthoId, , , iClgType, UserCurrency, pSpr, pOrderBy, pCFAAccount, pCrDrInd, showPostTrn)
                    End If
                Else
                    If IsNothing(iClgType) Then
                        GetList = AuthoData.GetList(BranchID, AuthoId, , RecordNo, , UserCurrency, pSpr, pOrderBy, pCFAAccount, pCrDrInd, showPostTrn)
                    Else
                        GetList = AuthoData.GetList(BranchID, AuthoId, , RecordNo, iClgType, UserCurrency, pSpr, pOrderBy, pCFAAccount, pCrDrInd, showPostTrn)
                    End If
                End If
            Else
                If IsNothing(RecordNo) Then
                    If IsNothing(iClgType) Then
                        GetList = AuthoData.GetList(BranchID, AuthoId, iNodeID, , , UserCurrency, pSpr, pOrderBy, pCFAAccount, pCrDrInd, showPostTrn)
                    Else
                        GetList = AuthoData.GetList(BranchID, AuthoId, iNodeID, , iClgType, UserCurrency, pSpr, pOrderBy, pCFAAccount, pCrDrInd, showPostTrn)
                    End If
                Else
                    If IsNothing(iClgType) Then
                        GetList = AuthoData.GetList(BranchID, AuthoId, iNodeID, RecordNo, , UserCurrency, pSpr, pOrderBy, pCFAAccount, pCrDrInd, showPostTrn)
                    Else
                        GetList = AuthoData.GetList(BranchID, AuthoId, iNodeID, RecordNo, iClgType, UserCurrency, pSpr, pOrderBy, pCFAAccount, pCrDrInd, showPostTrn)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Sub GetUnAuthoNoOfRecords(ByVal iBranchCode As Integer, ByRef OwnBranchRecords As Integer, ByRef OtherBranchRecords As Integer)
        ' Both outputs start at zero before the data layer is asked, so any count the data call
        ' does not set reads as zero.
        OwnBranchRecords = 0 : OtherBranchRecords = 0
        Try
            Dim oAutho As New dAuthorisation
            If oAutho IsNot Nothing Then
                oAutho.GetUnAuthoNoOfRecords(iBranchCode, OwnBranchRecords, OtherBranchRecords)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoNoOfRecords", gModuleName)
        End Try
    End Sub
End Class
