' Records a supervisor's decision on a bank guarantee: rejecting its retirement, or passing or
' rejecting its invocation. Each method first loads the guarantee into the object's own fields
' with GetRecord, so that call must succeed before any field is set. It then changes the
' supervisor, status and authorised flags on those fields and saves them through
' InsertUpdateRecord in authorise mode. Passing an invocation also posts its account entries and,
' for one bank nature, reverts any appropriation.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Data.basDBServer
Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon
    Public Function RejectRetire(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            ' Rejection sets Status to Reject and marks the retirement as authorised, so the
            ' reject is saved as a completed authorisation. The second InsertUpdateRecord argument
            ' is True here and in RejectInvoke, but False in PassInvoke.
            If GetRecord(pAcno, pGuaranteeNo, 0) = True Then
                Me.RetireSupervisor = pSupervisor
                Status = eGuaranteeStatus.Reject
                RetireAuthorised = 1
                Return Me.InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, True)
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRetire", g_modName)
        End Try
    End Function
    Public Function PassInvoke(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            If GetRecord(pAcno, pGuaranteeNo, 0) = True Then
                ' The supervisor passing the invocation must differ from the operator who recorded
                ' it.
                If Me.InvokeOperator = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0741")
                    Return False
                End If
                If IsValid() = True Then
                    Me.InvokeSupervisor = pSupervisor
                    Me.InvokeAuthorised = 1
                    ' The record is saved as authorised before PostAcEntriesOnBGInvoke runs. If
                    ' posting returns False, Msg0739 is appended to any existing ErrorStr with a
                    ' '|' separator.
                    If Me.InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, False) = True Then
                        If PostAcEntriesOnBGInvoke() = True Then
                            If GetBankNature() = BankNatureEnum.NABard Then
                                ' Reversion only runs when an appropriated amount exists.
                                If Me.AppropAmt <> 0 Then
                                    Me.RevertGuaranteeAppropriation(AppropriationStatus.Revert)
                                End If
                            End If
                            Return True
                        Else
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0739") + "|"
                            Return False
                        End If
                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0733")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassInvoke", g_modName)
        End Try
    End Function
    Public Function RejectInvoke(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            If GetRecord(pAcno, pGuaranteeNo, 0) = True Then
                Me.InvokeSupervisor = pSupervisor
                Status = eGuaranteeStatus.Reject
                InvokeAuthorised = 1
                Return Me.InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, True)
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectInvoke", g_modName)
        End Try
    End Function


End Class
