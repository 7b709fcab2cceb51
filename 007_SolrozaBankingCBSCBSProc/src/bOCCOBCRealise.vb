' Marks a batch, identified by branch code and batch number, as realised by driving a
' bOCCOBCReceive object set to its realise operation, and passes that object's error text up
' through ErrorStr. It also holds a list function and a routine that splits a delimited record
' list.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bOCCOBCRealise
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOCCOBCRealise"
    Public ErrorStr As String
    ''' <summary>
    ''' Returns True only when both the load and the update succeed; on either failure it appends
    ''' the receive object's ErrorStr and returns False.
    ''' </summary>
    Public Function fMarkAsRealised(ByVal pBranchCode As Object, ByVal pBatchNo As Integer) As Boolean
        Dim DAL As bOCCOBCReceive = Nothing
        Try
            ErrorStr = ""
            DAL = New bOCCOBCReceive
            With DAL
                ' Set before GetRecord and InsertUpdateRecord are called on the same object.
                .OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveRealise
                If .GetRecord(pBranchCode, pBatchNo, True, False) Then
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                        fMarkAsRealised = True
                    Else
                        ErrorStr += .ErrorStr
                    End If
                Else
                    ErrorStr += .ErrorStr
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkAsRealised", g_modName)
        Finally
            DAL = Nothing
        End Try
    End Function
    Public Function fGetListForRealisation() As DataTable
        Dim DAL As dOCCOBCReceive = Nothing
        Try
            DAL = New dOCCOBCReceive
            fGetListForRealisation = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkAsRealised", g_modName)
        Finally
            DAL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' pRecList is split into records on "|" and each record into fields on "^"; for example,
    ''' "a^b|c" gives the records "a^b" and "c", whose fields are "a", "b" and "c".
    ''' </summary>
    Public Function fReceiveListForRealize(ByRef pRecList As String) As Boolean
        Dim vIndex As Object
        Dim vLen As Integer
        Dim vData As Object
        Dim vNew As Object
        Try
            vData = Split(pRecList, "|")
            For vIndex = 0 To UBound(vData)
                vNew = Split(CStr(vData(vIndex)), "^")

                For vLen = 0 To UBound(vNew)
                Next vLen
            Next vIndex
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fReceiveListForRealize", g_modName)
        Finally
            vData = Nothing
            vNew = Nothing
        End Try
    End Function
End Class
