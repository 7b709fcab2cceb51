''' <summary>
''' Holds a customer's credit lines in a 1-based VB Collection and saves them as a batch. Callers
''' fill it through Add, which builds each bCustomerCreditLine from its parameters and stores it
''' under a generated text key. Item, Count and For Each then read the lines back.
''' InsertUpdateRecord walks the held lines in order, asks each to insert or update itself, and
''' gathers their error texts into ErrorStr. RemoveContents and Delete empty the collection by
''' position, and every member rethrows its errors through LANVOVEXError with its own name and
''' gModuleName.
''' </summary>
Public Class bCustomerCreditLineColl
    Inherits BusinessCommon
    Implements IEnumerable
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerCreditLineColl"
    Private mcolCustCrColl As New Collection
    ''' <summary>
    ''' Reset at the start of each InsertUpdateRecord call; afterwards it holds one error text per
    ''' failed line, each ended by a line break.
    ''' </summary>
    Public ErrorStr As String

    Public ReadOnly Property Count() As Short
        Get
            Count = mcolCustCrColl.Count
        End Get
    End Property

    Public Function Item(ByRef Index As Object) As bCustomerCreditLine
        'Used to retrieve the bCustomerCreditLine object sent as parameter

        Try
            ' An index past the end returns a new, empty bCustomerCreditLine rather than an error,
            ' so with 2 lines held Item(5) gives a blank line. An index of 0 or below reaches the
            ' Collection, and its error is rethrown.
            If Index > mcolCustCrColl.Count Then
                Item = New bCustomerCreditLine
            Else
                Item = mcolCustCrColl.Item(Index)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", gModuleName)
        Finally
        End Try
    End Function

    Public Function Delete(ByVal Index As Short) As Boolean
        'Used to delete the bCustomerCreditLine  object sent as parameter
        Try
            mcolCustCrColl.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)
        Finally
        End Try
    End Function

    Public Function Add(ByVal pCrLineNo As Short, ByVal pCustNo As Integer, ByVal pBranchId As Integer,
                        ByVal pBankCrLineNo As Short, ByVal pPurpose1From As Short, ByVal pPurpose2From As Short, ByVal pPurpose3From As Short,
                        ByVal pPurpose1To As Short, ByVal pPurpose2To As Short, ByVal pPurpose3To As Short,
                        ByVal pScheme1From As Short, ByVal pScheme2From As Short, ByVal pScheme3From As Short,
                        ByVal pScheme1To As Short, ByVal pScheme2To As Short, ByVal pScheme3To As Short,
                        ByVal pIndustry1From As Short, ByVal pIndustry2From As Short, ByVal pIndustry3From As Short,
                        ByVal pIndustry1To As Short, ByVal pIndustry2To As Short, ByVal pIndustry3To As Short,
                        ByVal pAmount As Double,
                        ByVal pStartDate As Object, ByVal pEndDate As Object,
                        ByVal pUsedAmount As Double, ByVal pRemarks As String, ByVal pCreateDate As Object, ByVal pLastModified As Object,
                        ByVal pStatus As Short, ByVal pAuthorised As Short, ByVal pOperator As Short, ByVal pSupervisor As Short, ByVal pInsertUpdate As Short,
                        Optional ByVal pNonFundAmt As Object = 0, Optional ByVal pUsedNonFundAmt As Object = 0, Optional ByVal pGuaranteeMode As Object = 1) As Boolean

        ' Each line's key is the count before adding plus one, as text. With 3 lines held, the new
        ' key is "4". If a line already holds that key, the next unused number is taken instead.
        Dim lCrLineNo As Short = NextFreeKey(mcolCustCrColl)
        ' The Collection stores the line under the generated key, not under pCrLineNo, which is
        ' only kept on the object.
        Dim objCustCR As bCustomerCreditLine
        Try
            objCustCR = New bCustomerCreditLine

            With objCustCR
                .CrLineNo = pCrLineNo
                .CustNo = pCustNo
                .BranchCode = pBranchId
                .BankCrLineNo = pBankCrLineNo
                .Purpose1From = pPurpose1From
                .Purpose1To = pPurpose1To
                .Purpose2From = pPurpose2From
                .Purpose2To = pPurpose2To
                .Purpose3From = pPurpose3From
                .Purpose3To = pPurpose3To
                .Industry1From = pIndustry1From
                .Industry1To = pIndustry1To
                .Industry2From = pIndustry2From
                .Industry2To = pIndustry2To
                .Industry3From = pIndustry3From
                .Industry3To = pIndustry3To
                .Scheme1From = pScheme1From
                .Scheme1To = pScheme1To
                .Scheme2From = pScheme2From
                .Scheme2To = pScheme2To
                .Scheme3From = pScheme3From
                .Scheme3To = pScheme3To
                .Amount = pAmount
                .Startdate = pStartDate
                .EndDate = pEndDate
                .UsedAmount = pUsedAmount
                .Remarks = pRemarks
                .CreateDate = pCreateDate
                .LastModifiedDate = pLastModified
                .Status = pStatus
                .Authorised = pAuthorised
                .OperatorID = pOperator
                .Supervisor = pSupervisor
                .InsertUpdateIndicator = pInsertUpdate

                ' These three come from Optional parameters, so a caller that omits them gets a
                ' non-fund amount and a used non-fund amount of 0 and a guarantee mode of 1.
                .NonFundAmount = pNonFundAmt
                .UsedNonFundAmt = pUsedNonFundAmt
                .GuaranteeMode = pGuaranteeMode
                mcolCustCrColl.Add(objCustCR, CStr(lCrLineNo))
            End With

            Add = True
            ' Only the local reference is cleared; the Collection still holds the object.
            objCustCR = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", gModuleName)
        Finally

        End Try
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Hands out the Collection's own enumerator, so For Each over this class visits the held
        ' lines in insertion order.
        Return mcolCustCrColl.GetEnumerator
    End Function

    Public Sub RemoveContents()
        Try
            Dim lCount As Object

            If mcolCustCrColl.Count > 0 Then
                ' Counting down keeps each remaining position valid: with 3 lines it deletes 3,
                ' then 2, then 1. Counting up would skip lines as the rest shift down.
                For lCount = mcolCustCrColl.Count To 1 Step -1
                    Delete(lCount)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Sub

    Public Function InsertUpdateRecord() As Boolean
        Dim lStatus As Boolean, i As Object
        Try
            ErrorStr = ""
            For i = 1 To mcolCustCrColl.Count
                ' An indicator of 0 sends the line to Insert; any other value sends it to Update.
                If mcolCustCrColl.Item(i).InsertUpdateIndicator = 0 Then
                    lStatus = mcolCustCrColl.Item(i).InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    If lStatus = False Then
                        ErrorStr = ErrorStr & mcolCustCrColl.Item(i).ErrorString & vbCrLf
                    End If

                Else
                    lStatus = mcolCustCrColl.Item(i).InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                    If lStatus = False Then
                        ErrorStr = ErrorStr & mcolCustCrColl.Item(i).ErrorString & vbCrLf
                    End If
                End If
            Next i

            ' A failure recorded earlier in the loop still forces False here, even when the last
            ' line succeeded. With no lines held the loop never runs, and lStatus keeps its
            ' default of False.
            If Trim(ErrorStr) <> "" Then
                lStatus = False
            End If

            InsertUpdateRecord = lStatus

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
        End Try
    End Function

End Class
