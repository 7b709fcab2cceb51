' Handles the receive side of bill batches, working on two collections: vColRecBatch holds the
' entries being received and vColOrgBatch the entries being revoked. Each entry is sent to a bocc
' instance when its BaseType is 1 to 3, or to a bobc instance when it is 4 to 6, and is loaded by
' branch, bill type, number and receive year. Validation problems are added to ErrorStr as
' resource messages and make the function return False; only unexpected exceptions are thrown,
' wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBSProc
Imports System.Transactions

Partial Public Class bOCCOBCReceive
    Inherits BusinessCommon

#Region "Revocation Processing"

    ''' <summary>
    ''' Checks the branch, the batch number and that vColOrgBatch is not empty. The checks append
    ''' messages but do not stop the loop, so the result can be False before any entry is checked.
    ''' </summary>
    Private Function fMarkOCCOBCRecRevoke(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, _
                                          ByVal pWorkingDate As Object) As Boolean
        Dim lType As Byte
        Dim pbillcontrol As Object = ""
        Dim vBOCC As bocc
        Dim vBOBC As bobc
        Dim vIndex As Integer

        Try
            vBOCC = New bocc
            vBOBC = New bobc
            fMarkOCCOBCRecRevoke = True

            If pBranchCode = 0 Then
                fMarkOCCOBCRecRevoke = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0916") & vbNewLine
            End If

            If pBatchNo = 0 Then
                fMarkOCCOBCRecRevoke = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0916") & vbNewLine
            End If

            If vColOrgBatch.Count = 0 Then
                fMarkOCCOBCRecRevoke = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0918") & vbNewLine
            End If

            ' The routing depends on BaseType. For example, an entry with BaseType 5 goes to vBOBC
            ' with lType 2, so it is validated as OBCReceiveRevoke.
            For vIndex = 1 To vColOrgBatch.Count
                With vColOrgBatch.Item(vIndex)
                    Select Case .BaseType
                        Case 1, 2, 3
                            pbillcontrol = vBOCC
                            lType = 1
                        Case 4, 5, 6
                            pbillcontrol = vBOBC
                            lType = 2
                    End Select

                    If lType = 1 Then
                        vBOCC.OperationType = EnOCCOperationType.OCCReceiveRevoke
                    Else
                        vBOBC.OperationType = EnOBCOperationType.OBCReceiveRevoke
                    End If

                    ' pbillcontrol is typed Object, so GetRecord and InsertUpdateRecord are
                    ' resolved at run time on bocc or bobc. An entry whose record is not found is
                    ' skipped and adds no message.
                    If pbillcontrol.GetRecord(pBranchCode, vColOrgBatch.Item(vIndex).billtype, _
                                           vColOrgBatch.Item(vIndex).number, vColOrgBatch.Item(vIndex).receiveyear) = True Then
                        If lType = 1 Then
                            ' The operation type is set again on the instance that was just
                            ' loaded, right before it is validated.
                            pbillcontrol.OperationType = EnOCCOperationType.OCCReceiveRevoke
                        Else
                            pbillcontrol.OperationType = EnOBCOperationType.OBCReceiveRevoke
                        End If

                        ' Runs only in Validate mode. A failure clears the result, but the loop
                        ' goes on so that every entry is checked.
                        If pbillcontrol.InsertUpdateRecord(DataUpdateEnum.Validate) = False Then
                            fMarkOCCOBCRecRevoke = False
                        End If

                    End If
                End With
            Next vIndex

        Catch ex As Exception
            ' Wraps any exception with the method name and g_modName and rethrows it, so callers
            ' never get a partial False from a crash.
            Throw LANVOVEXError(ex, "fMarkOCCOBCRecRevoke", g_modName)
        Finally
            vBOCC = Nothing
            vBOBC = Nothing
            pbillcontrol = Nothing
        End Try


    End Function
#End Region

    ''' <summary>
    ''' Returns an empty string for any input and leaves the ByRef arguments unchanged.
    ''' </summary>
    Function fGetIndividulaRec(ByRef pBranchCode As Integer, ByRef pBatchNo As Integer, ByRef pBillNo As Integer, ByRef pBillType As Integer, ByRef pBillYear As Short) As String
        Dim vRecData As dOCCOBCReceive
        Try
            fGetIndividulaRec = ""
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIndividulaRec", g_modName)
        Finally
            vRecData = Nothing
        End Try
    End Function

    Private Function fValidateBatchBillNos() As Boolean
        Dim vIndex As Integer
        Dim vCount As Integer
        Dim vBillNo As Integer
        Dim vBillType As Integer
        Dim vBillYear As Short
        Dim pbillcontrol As Object
        Dim lType As Byte
        Dim vCurrentIndex As Integer
        Dim vBOCC As bocc
        Dim vBOBC As bobc

        Try
            vBOCC = New bocc
            vBOBC = New bobc


            'validate for duplicate entries
            vCount = vColRecBatch.Count
            vCurrentIndex = 1
            fValidateBatchBillNos = True
            If vCount = 0 Then
                fValidateBatchBillNos = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1232") & vbNewLine
            Else
                ' The first pass compares every entry with every other entry on bill type, number
                ' and receive year. Each duplicate pair matches from both sides, so its message is
                ' added twice. The message joins the number and year as text: number 100 and year
                ' 5 give "1005".
                Do While vCurrentIndex < vCount + 1
                    vBillType = vColRecBatch.Item(vCurrentIndex).billtype
                    vBillNo = vColRecBatch.Item(vCurrentIndex).number
                    vBillYear = vColRecBatch.Item(vCurrentIndex).receiveyear

                    For vIndex = 1 To vCount
                        If vIndex <> vCurrentIndex Then
                            If vColRecBatch.Item(vIndex).billtype = vBillType And vColRecBatch.Item(vIndex).number = vBillNo And _
                            vColRecBatch.Item(vIndex).receiveyear = vBillYear Then
                                fValidateBatchBillNos = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1233"), vBillNo & vBillYear) & vbNewLine
                            End If
                        End If
                    Next vIndex
                    vCurrentIndex = vCurrentIndex + 1
                Loop

                ' The second pass runs only when no duplicates were found. It loads each record
                ' with the class's BranchCode property rather than with a parameter.
                If fValidateBatchBillNos = True Then
                    For vIndex = 1 To vCount
                        Select Case vColRecBatch.Item(vIndex).BaseType
                            Case 1, 2, 3
                                pbillcontrol = vBOCC
                                lType = 1
                                If vBOCC.GetRecord(BranchCode, vColRecBatch.Item(vIndex).billtype, vColRecBatch.Item(vIndex).number, vColRecBatch.Item(vIndex).receiveyear) = True Then
                                    ' An entry is accepted only if it is despatched (1) and not
                                    ' yet receive-authorised. If so, its BaseType is replaced by
                                    ' the stored one. Otherwise Msg1234 is reported with the type,
                                    ' number and year. A record that is not found adds no message.
                                    If vBOCC.despatched = 1 And vBOCC.receiveauthorised <> 1 Then
                                        vColRecBatch.Item(vIndex).BaseType = vBOCC.BaseType
                                    Else
                                        fValidateBatchBillNos = False
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1234"), vColRecBatch.Item(vIndex).billtype, vColRecBatch.Item(vIndex).number, vColRecBatch.Item(vIndex).receiveyear) & vbNewLine
                                    End If
                                End If
                            Case 4, 5, 6
                                pbillcontrol = vBOBC
                                lType = 2
                                If vBOBC.GetRecord(BranchCode, vColRecBatch.Item(vIndex).billtype, vColRecBatch.Item(vIndex).number, vColRecBatch.Item(vIndex).receiveyear) = True Then
                                    ' This is the same rule as for bocc, but bobc exposes the
                                    ' despatch flag as isdespatched.
                                    If vBOBC.isdespatched = 1 And vBOBC.receiveauthorised <> 1 Then
                                        vColRecBatch.Item(vIndex).BaseType = vBOBC.BaseType
                                    Else
                                        fValidateBatchBillNos = False
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1234"), vColRecBatch.Item(vIndex).billtype, vColRecBatch.Item(vIndex).number, vColRecBatch.Item(vIndex).receiveyear) & vbNewLine
                                    End If
                                End If
                        End Select
                    Next vIndex
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidateBatchBillNos ", g_modName)
        Finally
            vBOCC = Nothing
            vBOBC = Nothing
            pbillcontrol = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes from the last index down to 1, so removing an item never shifts the indices still to
    ''' be visited. Returns True when the collection is already empty.
    ''' </summary>
    Function fClearCol() As Boolean
        Dim vRecCounter As Integer

        Try
            fClearCol = True
            For vRecCounter = vColRecBatch.Count To 1 Step -1
                vColRecBatch.Delete(vRecCounter)
            Next


        Catch ex As Exception
            Throw LANVOVEXError(ex, "fClearCol ", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Passes the call to the data-layer method of the same name and returns its DataTable
    ''' unchanged.
    ''' </summary>
    Function fGetBillTypeForBillsReceive() As DataTable
        Dim vColl As dBillsControl
        Try
            vColl = New dBillsControl
            fGetBillTypeForBillsReceive = vColl.fGetBillTypeForBillsReceive
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBillTypeForBillsReceive", g_modName)
        Finally
            vColl = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns True for any arguments and does not touch data.
    ''' </summary>
    Private Function fAddInOCCRecTable(ByVal pBranchCode As Integer, ByVal pBillCtrlType As Short, _
                                ByVal pOCCNo As Integer, ByVal pOCCYear As Integer, _
                                ByVal pICCReceiveDate As Object) As Boolean
        Try
            fAddInOCCRecTable = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fAddInOCCRecTable", g_modName)
        End Try

    End Function


End Class
