' Fetches statement rows either for all customers or for a customer-number range set through the
' properties, and marks a customer's account through the data layer. GetStatmentDetails reads
' AllSelected, StartCustNo and EndCustNo, so they must be set before it is called. SetStatusMark
' takes its inputs as arguments and uses no state.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

Public Class bTodayStmtPrnAcs
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTodayStmtPrnAcs"

    Private mvarAllSelected As Byte 'local copy
    Private mvarStartCustNo As Integer 'local copy
    Private mvarEndCustNo As Integer 'local copy


    Public Property AllSelected() As Byte
        Get
            AllSelected = mvarAllSelected
        End Get
        Set(ByVal AllSel As Byte)
            mvarAllSelected = AllSel
        End Set
    End Property
    Public Property StartCustNo() As Integer
        Get
            StartCustNo = mvarStartCustNo
        End Get
        Set(ByVal vData As Integer)
            mvarStartCustNo = vData
        End Set
    End Property
    Public Property EndCustNo() As Integer
        Get
            EndCustNo = mvarEndCustNo
        End Get
        Set(ByVal vData As Integer)
            mvarEndCustNo = vData
        End Set
    End Property

    ''' <summary>
    ''' Only AllSelected = 1 asks for all customers, with 0 and 0 passed as the bounds; any other
    ''' value, such as 0 or 2, sends the StartCustNo to EndCustNo range. A Nothing result and an
    ''' empty table both come back as Nothing, so callers need to test for Nothing only. Clearing dt
    ''' in Finally drops only the local reference after the return value has been set.
    ''' </summary>
    Public Function GetStatmentDetails() As DataTable
        Dim objData As dTodayStmtPrnAcs
        Dim dt As DataTable

        Try
            objData = New dTodayStmtPrnAcs()

            If Me.AllSelected = 1 Then
                dt = objData.GetStatmentDetails(True, 0, 0)
            Else
                dt = objData.GetStatmentDetails(False, Me.StartCustNo, Me.EndCustNo)
            End If

            If dt Is Nothing Then
                GetStatmentDetails = Nothing
                Exit Function
            End If

            If dt.Rows.Count = 0 Then
                GetStatmentDetails = Nothing
                Exit Function
            End If
            GetStatmentDetails = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatmentDetails", g_modName)
        Finally
            objData = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the customer id and account number straight to the data layer and returns its result.
    ''' </summary>
    Public Function SetStatusMark(ByVal pCustId As Integer, ByVal pAcNo As Double) As Boolean
        Dim objData As dTodayStmtPrnAcs

        Try
            objData = New dTodayStmtPrnAcs()
            SetStatusMark = objData.SetStatusMark(pCustId, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetStatusMark", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
