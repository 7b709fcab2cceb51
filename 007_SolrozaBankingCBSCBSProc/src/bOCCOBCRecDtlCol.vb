' Keeps an in-memory, 1-based collection of OCC/OBC receive detail records. GetRecords fetches a
' table of rows for a branch and batch from dOCCOBCReceive. FillCollection then empties the
' collection and turns each row into a record through Add. Callers read the records back through
' Item, Count or For Each, and remove them through Delete or RemoveContents. Every public routine
' rethrows any failure as the exception built by LANVOVEXError, tagged with its method name and
' g_modName.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Public Class bOCCOBCRecDtlCol
    'The Module name used in the err.raise method

    Inherits BusinessCommon
    Implements IEnumerable

    ''' <summary>
    ''' Passed to LANVOVEXError with each method's name so that a rethrown error identifies this
    ''' class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOCCOBCRecDtlCol"
    ''' <summary>
    ''' Holds the records, reached both by 1-based position and by the text key that Add gives each
    ''' one.
    ''' </summary>
    Private mcolOCCOBCRec As Collection 'local copy of the collection

    ''' <summary>
    ''' The collection is created here, so every other member can use it without a null check.
    ''' </summary>
    Public Sub New()
        mcolOCCOBCRec = New Collection
    End Sub
    Public ReadOnly Property Count() As Short
        Get
            ' Collection.Count is an Integer narrowed to Short here, so more than 32767 records
            ' would raise an overflow error.
            Count = mcolOCCOBCRec.Count
        End Get
    End Property

    Public Function Item(ByRef Index As Object) As Enums.iOCCOBCRecDtl
        Const cMethodName As String = "Item"
        ' Never assigned, so it keeps the Integer default of 0.
        Dim MIN_INTEGER As Integer

        Try
            ' An index past the end returns a record whose fields are all 0 instead of raising an
            ' error. For example, with 3 records, Item(4) gives the all-zero record, while Item(0)
            ' reaches the collection and fails.
            If Index > mcolOCCOBCRec.Count Then
                Dim VB6IfElseTemp1 As New Enums.iOCCOBCRecDtl
                With VB6IfElseTemp1
                    .OCCReceivetransactionCode = MIN_INTEGER
                    .BatchNo = MIN_INTEGER
                    .BaseType = MIN_INTEGER
                    .branchcode = MIN_INTEGER
                    .billtype = MIN_INTEGER
                    .number = MIN_INTEGER
                    .receiveyear = MIN_INTEGER
                    .OCCAmount = MIN_INTEGER
                    .Commission = MIN_INTEGER
                    .Postage = MIN_INTEGER
                    .Exchange = MIN_INTEGER
                    .Rebate = MIN_INTEGER
                    .ODInterest = MIN_INTEGER
                    .CreditAmount = MIN_INTEGER
                    .Returned = MIN_INTEGER
                    .ReturnCode = MIN_INTEGER
                    .ReturnCharges = MIN_INTEGER
                    .GLAccountNo = MIN_INTEGER
                    .ReturnPostage = MIN_INTEGER

                    Item = VB6IfElseTemp1
                End With
            Else
                ' A numeric Index selects by position and a string Index selects by key, as Add
                ' stores it.
                Item = mcolOCCOBCRec(Index)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cMethodName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Removes by position, which shifts every later record down by one. It returns True or throws;
    ''' it never returns False.
    ''' </summary>
    Public Function Delete(ByVal Index As Short) As Boolean
        Const cMethodName As String = "Delete"

        Try
            ' An index outside 1 to Count makes Remove throw, and that error is rethrown wrapped.
            mcolOCCOBCRec.Remove(Index)
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, cMethodName, g_modName)
        End Try
    End Function

    Public Function Add(Optional ByVal pOCCReceivetransactionCode As Integer = 0, Optional ByVal pBatchNo As Integer = 0, Optional ByVal pBaseType As Integer = 0, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pBillType As Integer = 0, Optional ByVal pNumber As Integer = 0, Optional ByVal pReceiveYear As Short = 0, Optional ByVal poccamount As Double = 0, Optional ByVal pCommission As Double = 0, Optional ByVal ppostage As Double = 0, Optional ByVal pExchange As Double = 0, Optional ByVal pRebate As Double = 0, Optional ByVal pODInterest As Double = 0, Optional ByVal pCreditAmount As Double = 0, Optional ByVal preturned As Short = 0, Optional ByVal pReturnCode As Integer = 0, Optional ByVal pReturnCharges As Double = 0, Optional ByVal pGLAccountNo As Double = 0, Optional ByVal pReturnPostage As Double = 0) As Boolean
        Const cMethodName As String = "Add"

        ' Declared with New inside the method, so each call builds its own record object.
        Dim objOCCOBCRec As New Enums.iOCCOBCRecDtl
        Dim nextItemNum As Short

        Try
            ' Records are keyed by their position as text, e.g. "3" for the third, or by the next
            ' number no record holds.
            nextItemNum = NextFreeKey(mcolOCCOBCRec)

            With objOCCOBCRec
                .OCCReceivetransactionCode = pOCCReceivetransactionCode
                .BatchNo = pBatchNo
                .BaseType = pBaseType
                .branchcode = pBranchCode
                .billtype = pBillType
                .number = pNumber
                .receiveyear = pReceiveYear
                .OCCAmount = poccamount
                .Commission = pCommission
                .Postage = ppostage
                .Exchange = pExchange
                .Rebate = pRebate
                .ODInterest = pODInterest
                .CreditAmount = pCreditAmount
                .Returned = preturned
                .ReturnCode = pReturnCode
                .ReturnCharges = pReturnCharges
                .GLAccountNo = pGLAccountNo
                .ReturnPostage = pReturnPostage
                ' Collection.Add throws on a key that is already in use, so the key must come from
                ' NextFreeKey.
                mcolOCCOBCRec.Add(objOCCOBCRec, CStr(nextItemNum))
            End With
            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, cMethodName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Hands out the same enumerator as GetEnumerator, so both walk the records in the order they
    ''' were added.
    ''' </summary>
    Public Function NewEnum() As Object
        NewEnum = mcolOCCOBCRec.GetEnumerator

    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        GetEnumerator = mcolOCCOBCRec.GetEnumerator
    End Function

    ''' <summary>
    ''' The batch number is taken as a Double and passed unchanged to GetList.
    ''' </summary>
    Public Function GetRecords(ByVal pBranchCode As Integer, ByVal pBatchNo As Double) As Boolean
        Const cMethodName As String = "GetRecords"

        Dim dt As DataTable
        Dim Idt As Solroza.Banking.CBS.CBSData.dOCCOBCReceive
        Try
            Idt = New Solroza.Banking.CBS.CBSData.dOCCOBCReceive()
            dt = Idt.GetList(pBranchCode, pBatchNo)
            ' FillCollection replaces any records that are already loaded rather than adding to
            ' them.
            FillCollection(dt)
            GetRecords = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, cMethodName, g_modName)
        Finally
            ' Runs whether or not the lookup failed.
            Idt = Nothing
        End Try
    End Function

    ' Fills the collection with data from the datatable
    Private Sub FillCollection(ByVal dt As DataTable)
        Const cMethodName As String = "FillCollection"

        Dim res As Boolean
        Dim dr As DataRow
        Try
            ' Clearing comes before the empty checks, so a null or empty table leaves the
            ' collection empty rather than stale.
            RemoveContents()

            ' If the datatable is null or if there are no records get out
            If IsNothing(dt) Then Exit Sub
            If dt.Rows.Count = 0 Then Exit Sub

            ' Val reads only leading numeric text, so "12.5" gives 12.5 and "abc" gives 0. Values
            ' bound for Short parameters are rounded to the nearest even number, so 2.5 becomes 2.
            For Each dr In dt.Rows
                ' Joining "" turns DBNull into text, so Val gives 0 for a null column. The
                ' transaction code is always 0, columns 1 and 2 are skipped, the return charges come
                ' from column 37, and the last two fields are read by column name.
                res = Add(0, Val(dr.Item(0) & ""), Val(dr.Item(3) & ""), Val(dr.Item(4) & ""), Val(dr.Item(5) & ""), Val(dr.Item(6) & ""), Val(dr.Item(7) & ""), Val(dr.Item(8) & ""), Val(dr.Item(9) & ""), Val(dr.Item(10) & ""), Val(dr.Item(11) & ""), Val(dr.Item(12) & ""), Val(dr.Item(13) & ""), Val(dr.Item(14) & ""), Val(dr.Item(15) & ""), CShort(Val(dr.Item(16) & "")), Val(dr.Item(37) & ""), Val(dr.Item("glaccount") & ""), Val(dr.Item("ReturnPostage") & ""))
            Next

            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, cMethodName, g_modName)
        End Try
    End Sub

    '     add different supportive functions
    Public Sub RemoveContents()
        Const cMethodName As String = "RemoveContents"

        Dim i As Object
        Try
            If mcolOCCOBCRec.Count > 0 Then
                ' Removing from the highest position down means each index i still exists when it
                ' is deleted.
                For i = mcolOCCOBCRec.Count To 1 Step -1
                    Delete(CShort(i))
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cMethodName, g_modName)
        End Try
    End Sub


End Class
