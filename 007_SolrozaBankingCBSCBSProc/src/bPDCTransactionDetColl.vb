'*******************************************************
'Class Name : clsPDCTransactionDetColl
'Created Date   : 9/29/2010
'Purpose        : Manage clsPDCTransactionDet Organisation.
'*******************************************************
Public Class bPDCTransactionDetColl
    Inherits BusinessCommon
    Implements IEnumerable

#Region "** Class Constants and Private Variables "

    'Put all constants and private variables here...
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bPDCTransactionDetColl"
    Public ErrorStr As String
    ''' <summary>
    ''' A VB Collection, so its positions are 1-based. Item, Delete and Remove all use that
    ''' numbering.
    ''' </summary>
    Private Dim mvarColl As New Collection
    ''' <summary>
    ''' Parent key given to items by the first Add overload and to every item by SaveCollection.
    ''' FillCollection sets it from its argument.
    ''' </summary>
    Private Dim mvarPDCAuto As Integer
#End Region

#Region "** Class Properties (Private) "
    'All private properties here ...

#End Region

#Region "** Class Properties (Public) "
    'All public properties here ...
    ReadOnly Property Count() As Integer
        Get
            Count = mvarColl.Count
        End Get

    End Property


    Public Property PDCAuto() As Integer
        Get
            PDCAuto = mvarPDCAuto
        End Get
        Set(ByVal Value As Integer)
            mvarPDCAuto = Value
        End Set
    End Property
#End Region

#Region "** Class Methods (Private) "
    'All private methods here ...
#End Region

#Region "** Class Methods (Public) "
    Public Function Item(ByVal Index As Integer) As bPDCTransactionDet
        Try
            ' The And evaluates both comparisons. An index outside 1..Count gives a new empty
            ' detail object instead of Nothing. For example, with Count 3, Item(4) returns an
            ' object whose fields are all zero or Nothing.
            If Index >= 1 And Index <= mvarColl.Count Then
                'Return the element of the collection, passed as Index
                If IsNothing(mvarColl.Item(Index)) Then
                    Return Nothing
                Else
                    Return CType(mvarColl.Item(Index), bPDCTransactionDet)
                End If
            Else
                Return New bPDCTransactionDet
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "Item", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same effect as Remove. An out-of-range index throws and is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function Delete(ByVal Index As Integer) As Boolean
        Try
            ' Removing by index shifts later items down, so after Delete(1) the former item 2 is
            ' at index 1.
            mvarColl.Remove(Index)
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "Delete", gModuleName)
        End Try

    End Function
    Public Function Add(ByVal ChequeNo As Integer, ByVal ChequeDate As Object, ByVal Amount As Decimal, ByVal Particulars As String) As Boolean
        Dim objClass As bPDCTransactionDet

        Try
            ' The new item keeps SrNo 0, which SaveCollection treats as a record to insert.
            objClass = New bPDCTransactionDet

            With objClass
                .PDCAuto = PDCAuto
                .ChequeNo = ChequeNo
                .ChequeDate = ChequeDate
                .Particulars = Particulars
                .Amount = Amount
                '<begin 12/02/2002 1105>
            End With
            mvarColl.Add(objClass)

            Add = True

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ADD", gModuleName)
        End Try

    End Function

    Public Function Add(ByVal pdCTrnDtl As bPDCTransactionDet) As Boolean
        Try
            ' A Nothing argument is replaced with an empty detail object, so Count still grows by
            ' one.
            If IsNothing(pdCTrnDtl) Then pdCTrnDtl = New bPDCTransactionDet
            mvarColl.Add(pdCTrnDtl)
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ADD", gModuleName)
        End Try
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerates the underlying Collection in insertion order and yields items typed as
        ' Object.
        GetEnumerator = mvarColl.GetEnumerator
    End Function

    Public Function Remove(ByVal Index As Integer) As Boolean

        Try
            ' As with Delete, an out-of-range index makes Collection.Remove throw, and that error
            ' is rethrown through LANVOVEXError.
            mvarColl.Remove(Index)
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "Remove", gModuleName)
        End Try
    End Function

    Public Sub Clear()
        Try
            'clear the collection
            mvarColl.Clear()

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "Clear", gModuleName)
        End Try
    End Sub

    '<begin 12/02/2002 1116>
    Public Function FillCollection(ByVal PDCAuto As Integer) As Boolean
        Dim rsMain As DataTable
        Dim objTrnDtl As CBSData.dPDCTransactionDet
        Dim bPdcTrnDtlClass As bPDCTransactionDet
        Dim dr As DataRow
        Try
            ' Remembering the key lets a later SaveCollection call target the same parent.
            Me.PDCAuto = PDCAuto

            ' Clearing first makes a repeat call replace the items rather than append to them.
            Clear()

            objTrnDtl = New CBSData.dPDCTransactionDet
            rsMain = objTrnDtl.GetList(PDCAuto)
            ' A parent with no detail rows still returns True, leaving the collection empty.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Return True


            For Each dr In rsMain.Rows
                bPdcTrnDtlClass = New bPDCTransactionDet
                ' Each item keeps the SrNo from its row, so SaveCollection later updates that
                ' record instead of inserting a new one.
                bPdcTrnDtlClass.FillProperties(dr)

                Add(bPdcTrnDtlClass)
            Next

            Return True

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillCollection", gModuleName)
        End Try
    End Function
    '<end 12/02/2002 1116>

    Public Function SaveCollection(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim drArr() As DataRow
        Dim dr As DataRow
        Dim rsMain As DataTable
        Dim objTrnDtl As CBSData.dPDCTransactionDet
        Dim bPDCTransactionDetClass As bPDCTransactionDet
        Dim i As Int32

        Try
            SaveCollection = False

            'transaction is already saved
            If mvarColl.Count = 0 Then Return True

            'This PDCAuto is not saved, Too bad.
            If PDCAuto <= 0 Then Return True

            'set current record pointer
            objTrnDtl = New CBSData.dPDCTransactionDet
            ' Loads the rows already stored for this parent. Matching items update these rows in
            ' place, and stored rows with no matching item are left as they are.
            rsMain = objTrnDtl.GetList(PDCAuto)


            For i = 1 To mvarColl.Count
                bPDCTransactionDetClass = Item(i)
                ' Every item is forced onto the collection's PDCAuto, overriding any value it
                ' carried.
                bPDCTransactionDetClass.PDCAuto = PDCAuto

                If bPDCTransactionDetClass.SrNo = 0 Then   ' ADD mode
                    dr = rsMain.NewRow
                Else
                    'Find a record and set for update mode
                    drArr = rsMain.Select("SrNo=" & bPDCTransactionDetClass.SrNo)
                    If drArr.Length > 0 Then
                        dr = drArr(0)
                    Else
                        dr = rsMain.NewRow
                        ' An item whose SrNo is not among the stored rows gets SrNo 0, so the
                        ' checks below treat it as an insert.
                        bPDCTransactionDetClass.SrNo = 0
                    End If
                End If
                If bPDCTransactionDetClass.SrNo = 0 Then
                    ' Only new rows get the Initiated status. Rows being updated keep the Status
                    ' their item already holds.
                    bPDCTransactionDetClass.Status = Enums.EnumClass.Status.Initiated
                End If
                bPDCTransactionDetClass.FillRs(dr)

                ' Stored rows found by Select are already in the table, so only new rows need
                ' adding.
                If bPDCTransactionDetClass.SrNo = 0 Then rsMain.Rows.Add(dr)
            Next

            ' One data-layer call saves every added and changed row. Its result is what
            ' SaveCollection returns.
            SaveCollection = objTrnDtl.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "SaveCollection", gModuleName)

        End Try

    End Function
#End Region
End Class
