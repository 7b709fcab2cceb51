' Holds business checks and updates for OBC records, working on shared state: the rsMain table,
' the mbillsLimit record, purchasedate and the ErrorStr message buffer. fGetRecOnBrChqNo loads
' rows by branch and cheque number into rsMain. fMarkAsIBCRecInOBC edits the row that GetRecord
' selects and saves it. ValidLimit returns limit problems as pipe-separated messages.
' CheckOprSprLevels appends to ErrorStr rather than returning text. Every method rethrows failures
' through LANVOVEXError, tagged with a method label.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData


Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports Solroza.Banking.CBS.BusinessProcess
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bobc
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns True only when a row exists and its receiveauthorised is null or any value other
    ''' than 1. It returns False when no row is found or the row is authorised. rsMain keeps the
    ''' loaded rows afterwards.
    ''' </summary>
    Private Function fGetRecOnBrChqNo(ByVal pObcBranchCode As Integer, ByVal pChqNo As Object) As Boolean
        Dim lDataAccessOBC As dobc
        Try
            fGetRecOnBrChqNo = False
            'Instantiate Data Access for OBC Table 
            lDataAccessOBC = New dobc
            rsMain = lDataAccessOBC.GetRecOnBrChqNo(pObcBranchCode, pChqNo, Nothing)
            If (Not rsMain Is Nothing) AndAlso rsMain.Rows.Count > 0 Then
                With rsMain
                    ' OrElse stops at a null value, so the comparison never runs on DBNull; Option
                    ' Strict Off allows comparing the object value with a Short.
                    If IsDBNull(.Rows(0)("receiveauthorised")) OrElse .Rows(0)("receiveauthorised") <> CShort(1) Then
                        fGetRecOnBrChqNo = True
                    Else
                        fGetRecOnBrChqNo = False
                    End If
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetRecOnBrChqNo", g_modName)
        Finally
            lDataAccessOBC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True even when GetRecord finds nothing, so the result does not show whether a row
    ''' was updated.
    ''' </summary>
    Public Function fMarkAsIBCRecInOBC(ByVal pBranchCode As Integer, ByVal pBillCtrlType As Short, ByVal pOBCNo As Integer, ByVal pOBCYear As Integer, ByVal pIBCReceiveDate As Object) As Boolean
        Dim lDataAccessOBC As dobc
        Try
            'Instantiate Data Access for OBC Table 
            lDataAccessOBC = New dobc
            If GetRecord(pBranchCode, pBillCtrlType, pOBCNo, pOBCYear) Then
                ' The code edits the first row of rsMain, so it relies on GetRecord having loaded
                ' the matching OBC there.
                rsMain.Rows(0).Item("IbcReceived") = CShort(1)
                ' A null-like receive date is stored as DBNull rather than as a date value.
                rsMain.Rows(0).Item("IBCReceiveDate") = IIf(IsDateNull(pIBCReceiveDate), DBNull.Value, pIBCReceiveDate)
                lDataAccessOBC.InsertUpdateRecord(rsMain)
            End If
            fMarkAsIBCRecInOBC = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkAsIBCRecInOBC", g_modName)
        Finally
            lDataAccessOBC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty result means no problem. A missing limit gives Msg1143 alone, and a renewal before
    ''' the purchase date gives Msg1142 alone. Otherwise warnings are joined with a trailing "|".
    ''' The default base type matches neither branch, so it returns "".
    ''' </summary>
    Public Function ValidLimit(ByVal pAcNo As Double, ByVal pCurPurAmt As Decimal, Optional ByVal pBaseType As EnOCCOBCBaseType = Nothing) As String
        Try
            ValidLimit = ""
            If pBaseType = EnOCCOBCBaseType.BaseTypeProduceLimit Then
                With mbillsLimit
                    'Getting record from billslimit table
                    If .GetRecord(pAcNo, BillLimitType.ProduceLimit, Me.BranchCode) Then
                        'Limit renewed before the purchase date
                        If CDate(.RenewalDate) < CDate(purchasedate) Then
                            ValidLimit = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1142"), .RenewalDate)
                            Exit Function
                        End If
                        'Limit Expiry
                        If CDate(.RenewalDate) < DateTime.FromOADate(CDate(purchasedate).ToOADate + 10) Then
                            ' Plain assignment is safe here because ValidLimit is still empty at
                            ' this point; the messages below append with +=.
                            ValidLimit = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1148"), .RenewalDate) & "|"
                        End If
                        ' Example: used 80,000, sanction 100,000 and purchase 30,000 give 110,000,
                        ' which is over the sanction. The messages report 20,000 available and
                        ' 10,000 in excess.
                        If .usedlimit + pCurPurAmt > .sanctionlimit Then
                            ValidLimit += String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1144"), (.sanctionlimit - .usedlimit)) & "|"
                            ValidLimit += String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1145"), .sanctionlimit) & "|"
                            ValidLimit += String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1146"), .usedlimit) & "|"
                            ValidLimit += String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1147"), CStr((.usedlimit + pCurPurAmt) - .sanctionlimit)) & "|"
                        End If
                    Else
                        ValidLimit = GetBusinessMessage(BusinessResource.CommonResource, "Msg1143")
                    End If
                End With

            ElseIf pBaseType = EnOCCOBCBaseType.BaseTypeCirculateLimit Then
                With mbillsLimit
                    'Getting record from billslimit table
                    If .GetRecord(pAcNo, BillLimitType.CirculateLimit, Me.BranchCode) Then
                        'Limit renewed before the purchase date
                        If CDate(.RenewalDate) < CDate(purchasedate) Then
                            ValidLimit = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1142"), .RenewalDate)
                            Exit Function
                        End If
                        'Limit Expiry
                        If CDate(.RenewalDate) < DateTime.FromOADate(CDate(purchasedate).ToOADate + 10) Then
                            ValidLimit = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1148"), .RenewalDate) & "|"
                        End If
                        If .usedlimit + pCurPurAmt > .sanctionlimit Then
                            ValidLimit += String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1144"), (.sanctionlimit - .usedlimit)) & "|"
                            ValidLimit += String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1145"), .sanctionlimit) & "|"
                            ValidLimit += String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1146"), .usedlimit) & "|"
                            ValidLimit += String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1147"), CStr((.usedlimit + pCurPurAmt) - .sanctionlimit)) & "|"
                        End If
                    Else
                        ValidLimit = GetBusinessMessage(BusinessResource.CommonResource, "Msg1143")
                    End If
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateLimit", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Only new, real-change, sale and forcibly-due operations are checked; every other type
    ''' passes. On failure it appends Msg1149 to ErrorStr and returns False.
    ''' </summary>
    Public Function CheckOprSprLevels() As Boolean
        ' Both levels start at 0, and the comparison after CheckLevels relies on that call setting
        ' them.
        Dim lOperatorLvl As Short
        Dim lSupervisorLvl As Short
        Dim lOperatorID As Short
        Dim lSupervisorID As Short
        Dim lUser As bUsers
        Try
            lUser = New bUsers

            If Me.OperationType = EnOBCOperationType.OBCNew Then
                ' CShort conversion raises an overflow for an ID outside the Short range, which
                ' the Catch rethrows.
                lOperatorID = CShort(Operator_Renamed)
                lSupervisorID = CShort(Supervisor)
            ElseIf Me.OperationType = EnOBCOperationType.OBCChangeReal Then
                lOperatorID = CShort(Operator_Renamed)
                lSupervisorID = CShort(Supervisor)
            ElseIf (Me.OperationType = EnOBCOperationType.OBCSale Or Me.OperationType = EnOBCOperationType.OBSForciblyDue) Then
                ' Sale and forcibly-due operations are checked against the purchase operator and
                ' supervisor instead of the entry pair.
                lOperatorID = CShort(purchaseoperator)
                lSupervisorID = CShort(purchasesupervisor)
            Else
                CheckOprSprLevels = True
                Exit Function
            End If
            lUser.CheckLevels(lOperatorLvl, lSupervisorLvl, lOperatorID, "", lSupervisorID, "")
            ' Fails when the operator's level is numerically lower than the supervisor's; equal
            ' levels pass.
            If lOperatorLvl < lSupervisorLvl Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1149") & "|"
                CheckOprSprLevels = False
                Exit Function
            End If
            CheckOprSprLevels = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckOprSprLevels", g_modName)
        Finally
            lUser = Nothing
        End Try
    End Function



End Class
