' Marks outward-clearing cheques as received, realised or returned, stamps their incoming-clearing
' arrival, and checks operator and supervisor levels. fMarkOCCAsRecOnICCRealise first calls
' fGetRecOnBrChqNo, which loads the shared rsMain table by branch and cheque number. It then
' writes the instance's receipt fields into row 0 and saves the table through docc.
' fMarkAsICCRecInOCC works the same way through GetRecord and rsMain. Schedule numbering is passed
' straight to docc.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bocc
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True without saving when no unauthorised record matches, so False only means the
    ''' docc save reported failure. Empty strings and zero numbers become DBNull (recfrombank 0 is
    ''' stored as NULL); IIf evaluates both branches before choosing.
    ''' </summary>
    Function fMarkOCCAsRecOnICCRealise(ByVal pOCCBranchCode As Integer, ByVal pChqNo As Object, Optional ByVal pIsReturned As Boolean = False, Optional ByVal pReturnReason As String = "", Optional ByVal pReturnDate As Object = Nothing) As Boolean
        Dim lDocc As docc
        Try
            lDocc = New docc
            fMarkOCCAsRecOnICCRealise = True
            ' rsMain is filled here and reused below, so the edits go to the row fGetRecOnBrChqNo
            ' loaded.
            If fGetRecOnBrChqNo(pOCCBranchCode, pChqNo) Then
                If Not IsNothing(rsMain) Then
                    If rsMain.Rows.Count = 0 Then Exit Function
                    With rsMain
                        .Rows(0).Item("received") = 1
                        .Rows(0).Item("recfrombank") = IIf(recfrombank = 0, System.DBNull.Value, recfrombank)
                        .Rows(0).Item("recfrombranch") = IIf(recfrombranch = "", System.DBNull.Value, recfrombranch)
                        .Rows(0).Item("recchqddind") = IIf(recchqddind = 0, System.DBNull.Value, recchqddind)
                        .Rows(0).Item("recchqddno") = IIf(recchqddno = "", System.DBNull.Value, recchqddno)
                        .Rows(0).Item("recchqdddate") = IIf(IsDateNull(recchqdddate), System.DBNull.Value, recchqdddate)
                        .Rows(0).Item("sendcommission") = IIf(sendcommission = 0, System.DBNull.Value, sendcommission)
                        .Rows(0).Item("sendpostage") = IIf(sendpostage = 0, System.DBNull.Value, sendpostage)
                        .Rows(0).Item("sendadjustment") = IIf(sendadjustment = 0, System.DBNull.Value, sendadjustment)
                        .Rows(0).Item("sendamount") = IIf(sendamount = 0, System.DBNull.Value, sendamount)
                        ' Receipt date is the working date of the outward-clearing branch, not of
                        ' the receiving branch.
                        .Rows(0).Item("recdate") = FetchWorkingDate(pOCCBranchCode)
                        .Rows(0).Item("recsupervisor") = IIf(recsupervisor = 0, System.DBNull.Value, recsupervisor)
                        .Rows(0).Item("recoperator") = IIf(recoperator = 0, System.DBNull.Value, recoperator)
                        .Rows(0).Item("recremark") = IIf(recremark = "", System.DBNull.Value, recremark)
                        .Rows(0).Item("recnode") = IIf(recnode = 0, System.DBNull.Value, recnode)
                        .Rows(0).Item("schedulealpha") = IIf(schedulealpha = "", System.DBNull.Value, schedulealpha)
                        .Rows(0).Item("schedulenumber") = IIf(schedulenumber = "", System.DBNull.Value, schedulenumber)
                        ' Set first as the default; a returned cheque overwrites it with
                        ' EnOCCStatus.Returned below.
                        .Rows(0).Item("Status") = CommonStatusEnum.comModified

                        If pIsReturned Then
                            .Rows(0).Item("returned") = True
                            .Rows(0).Item("returnreason") = pReturnReason
                            .Rows(0).Item("ReturnDate") = IIf(IsDateNull(pReturnDate), System.DBNull.Value, pReturnDate)
                            .Rows(0).Item("Status") = EnOCCStatus.Returned
                        Else
                            ' A realised cheque takes the receipt date just set, so both dates
                            ' match.
                            .Rows(0).Item("realisedate") = .Rows(0).Item("recdate")
                            .Rows(0).Item("realised") = 1
                        End If
                    End With
                    If lDocc.InsertUpdateRecord(rsMain) Then
                        fMarkOCCAsRecOnICCRealise = True
                    Else
                        fMarkOCCAsRecOnICCRealise = False
                    End If
                End If
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "fMarkOCCAsRecOnICCRealise", g_modName)
        Finally
            lDocc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' True only when a row exists and receiveauthorised is NULL or not 1. rsMain is replaced even
    ''' when the result is False, so callers must check the result before using it.
    ''' </summary>
    Private Function fGetRecOnBrChqNo(ByVal pOCCBranchCode As Integer, ByVal pChqNo As Object) As Boolean
        Dim lDocc As docc
        Try
            fGetRecOnBrChqNo = False
            lDocc = New docc
            rsMain = lDocc.GetRecOnBrChqNo(pOCCBranchCode, pChqNo, Nothing)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    With rsMain
                        ' OrElse keeps the numeric comparison away from a DBNull value.
                        If IsDBNull(.Rows(0).Item("receiveauthorised")) OrElse .Rows(0).Item("receiveauthorised") <> 1 Then
                            fGetRecOnBrChqNo = True
                        Else
                            fGetRecOnBrChqNo = False
                        End If
                    End With
                End If
            End If
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "fGetRecOnBrChqNo", g_modName)
        Finally
            lDocc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True whether or not GetRecord found the record, and the result of the docc save is
    ''' not checked.
    ''' </summary>
    Function fMarkAsICCRecInOCC(ByVal pBranchCode As Integer, ByVal pBillCtrlType As Short, ByVal pOCCNo As Integer, ByVal pOCCYear As Integer, ByVal pICCReceiveDate As Object, Optional ByVal pIsForRelised As Boolean = False) As Boolean
        Dim lDocc As docc
        Try
            lDocc = New docc
            ' GetRecord is expected to leave the matching row at index 0 of rsMain.
            If GetRecord(pBranchCode, pBillCtrlType, pOCCNo, pOCCYear) Then
                rsMain.Rows(0).Item("IccReceived") = 1
                rsMain.Rows(0).Item("ICCReceiveDate") = IIf(IsDateNull(pICCReceiveDate), System.DBNull.Value, pICCReceiveDate)
                If pIsForRelised Then
                    rsMain.Rows(0).Item("realised") = 1
                End If
                lDocc.InsertUpdateRecord(rsMain)
            End If
            fMarkAsICCRecInOCC = True
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "fMarkAsICCRecInOCC", g_modName)
        Finally
            lDocc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Picks the operator and supervisor pair for the current OperationType. Any other operation
    ''' type passes without a check.
    ''' </summary>
    Function CheckOprSprLevels() As Boolean
        Dim opr As Short
        Dim spr As Short
        Dim oprlvl As Short
        Dim sprlvl As Short
        Dim usr As bUsers
        Try
            usr = New bUsers
            CheckOprSprLevels = True
            If Me.OperationType = Enums.EnumClass.EnOCCOperationType.enmSend Or _
               Me.OperationType = Enums.EnumClass.EnOCCOperationType.enmReauthRealise Then
                ' CShort fails on values beyond the Short range, and that error is rethrown
                ' through LANVOVEXError.
                opr = CShort(Me.Operator_Renamed)
                spr = CShort(Me.Supervisor)
            ElseIf Me.OperationType = Enums.EnumClass.EnOCCOperationType.ReceiveOCC Or _
                   Me.OperationType = Enums.EnumClass.EnOCCOperationType.enmReauthReceive Then
                opr = CShort(Me.recoperator)
                spr = CShort(Me.recsupervisor)
            ElseIf Me.OperationType = Enums.EnumClass.EnOCCOperationType.Purchase Or _
                   Me.OperationType = Enums.EnumClass.EnOCCOperationType.enmReauthPurchase Then
                opr = CShort(Me.purchaseoperator)
                spr = CShort(Me.purchasesupervisor)
            Else
                Return True
            End If

            ' oprlvl and sprlvl start at 0, and the comparison below relies on this call setting
            ' them.
            usr.CheckLevels(oprlvl, sprlvl, opr, "", spr, "")

            ' The check fails when the operator's level is numerically lower than the
            ' supervisor's. For example, operator 2 against supervisor 3 fails, and equal levels
            ' pass.
            If oprlvl < sprlvl Then
                CheckOprSprLevels = False
                ' Messages build up in ErrorStr with "|" separators, so earlier validation
                ' messages are kept.
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1149") + "|"
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckOprSprLevels", g_modName)
        Finally
            usr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to docc for the next schedule number of the given year.
    ''' </summary>
    Public Function GetNewScheduleNo(ByVal Year As Integer) As Integer
        Try
            Dim OCC As New docc
            GetNewScheduleNo = OCC.GetNewScheduleNo(Year)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewScheduleNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Sends the caller's table of schedule assignments to docc in one call and returns its result.
    ''' </summary>
    Public Function UpdateOccSchdNo(ByVal Dt As DataTable) As Boolean
        Try
            Dim OCC As New docc
            UpdateOccSchdNo = OCC.UpdateOccSchdNo(Dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateOccSchdNo", g_modName)
        End Try
    End Function
End Class
