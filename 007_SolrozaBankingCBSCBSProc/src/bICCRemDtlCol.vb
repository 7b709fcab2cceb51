''' <summary>
''' Keeps remittance detail records of type Enums.iICCRemDtl in memory. GetRecords asks
''' CBSData.dICCRemittance for the rows of one branch and batch. FillCollection empties the list and
''' passes each row, by column position, to Add, which files the record under a text key. Callers
''' read records through Count, Item (by position) or For Each through GetEnumerator, and remove
''' them by position with Delete or RemoveContents. Except in Delete, caught errors are rethrown
''' through LANVOVEXError with the method name and g_modName.
''' </summary>
Public Class bICCRemDtlCol : Inherits BusinessCommon : Implements IEnumerable
	''' <summary>
	''' Passed to LANVOVEXError as the module name for every wrapped error.
	''' </summary>
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIBUserMaster"

	''' <summary>
	''' The one store that every member reads or changes, holding records in the order they were
	''' added; it is created in the constructor.
	''' </summary>
	Private mColICCRem As Collection

	Private Sub Class_Initialize_Renamed()
		mColICCRem = New Collection
	End Sub

	Public Sub New()
		MyBase.New()
		' Creates the collection before any other member can run.
		Class_Initialize_Renamed()
	End Sub

	Public ReadOnly Property Count() As Short
		Get
			Count = mColICCRem.Count
		End Get
	End Property

    Public Function Item(ByRef Index As Object) As Enums.iICCRemDtl
        Dim l_strNull As Object = ""
        Try
            ' An index past the end does not throw. It returns a blank record whose text fields
            ' hold "", with billyear set to 1.
            If Index > mColICCRem.Count Then
                Item = New Enums.iICCRemDtl
                With Item
                    .BatchNo = l_strNull
                    .cType1 = Nothing
                    .BaseType = l_strNull
                    .branchcode = l_strNull
                    .billtype = l_strNull
                    .number = l_strNull
                    .billyear = 1
                    .Commission = l_strNull
                    .Postage = l_strNull
                    .Exchange = l_strNull
                    .Rebate = l_strNull
                    .ODInterest = l_strNull
                    .CreditAmount = l_strNull
                    .Amount = l_strNull
                    .CommissionPattern = l_strNull
                    .PostagePattern = l_strNull
                End With
            Else
                ' Index is 1-based here; a text index would match an item by its key instead.
                Item = mColICCRem.Item(Index)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", g_modName)
        End Try
    End Function

	Public Function Delete(ByVal Index As Short) As Boolean
		' Removes by 1-based position, so later items move down one place. Any error from
		' Collection.Remove reaches the caller without being wrapped.
		mColICCRem.Remove(Index)
		Delete = True
	End Function

	Public Function Add(Optional ByVal pBatchNo As Integer = 0, Optional ByVal pCType As String = "", Optional ByVal pBaseType As Integer = 0, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pBillType As Integer = 0, Optional ByVal pNumber As Integer = 0, Optional ByVal pBillYear As Short = 0, Optional ByVal pBillAmount As Double = 0, Optional ByVal pCommission As Double = 0, Optional ByVal ppostage As Double = 0, Optional ByVal pExchange As Double = 0, Optional ByVal pRebate As Double = 0, Optional ByVal pODInterest As Double = 0, Optional ByVal pCreditAmount As Double = 0, Optional ByVal pCommissionPattern As Integer = 0, Optional ByVal pPostagePattern As Integer = 0, Optional ByVal pFormCReceived As Integer = 0) As Boolean
		Try
			Dim l_BillPayment As New Enums.iICCRemDtl
			Dim l_Index As Short

			' The key is Count + 1 as text, e.g. "4" for the fourth entry, or the next number no
			' entry holds.
			l_Index = NextFreeKey(mColICCRem)
			With l_BillPayment
				.BatchNo = pBatchNo
				.cType1 = pCType
				.BaseType = pBaseType
				.branchcode = pBranchCode
				.billtype = pBillType
				.number = pNumber
				.billyear = pBillYear
                .Commission = pCommission
                .Postage = ppostage
				.Exchange = pExchange
				.Rebate = pRebate
				.ODInterest = pODInterest
				.CreditAmount = pCreditAmount
                .Amount = pBillAmount
                .CommissionPattern = pCommissionPattern
                .PostagePattern = pPostagePattern
                .FormCReceived = pFormCReceived
			End With
			' Add returns True only after the record has been stored; any failure is wrapped and
			' thrown, so it never returns False.
			mColICCRem.Add(l_BillPayment, l_Index)
			Add = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "Add", g_modName)
		End Try
	End Function

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
		' Hands out the inner collection's enumerator, so For Each yields the stored records in
		' the order they were added.
		GetEnumerator = mColICCRem.GetEnumerator
	End Function

	Private Sub Class_Terminate_Renamed()
		RemoveContents()
	End Sub

    Public Function GetRecords(ByVal pBranchCode As Integer, ByVal pBatchNo As Double) As Boolean
        Dim l_strNull As Object = ""

        Try
            Dim l_dICCRem As New CBSData.dICCRemittance
            Dim l_dtTemp As New DataTable
            l_dICCRem = New CBSData.dICCRemittance
            ' The returned table goes to FillCollection, which replaces everything the list held
            ' before.
            l_dtTemp = l_dICCRem.GetList(pBranchCode, pBatchNo)
            If Len(l_dtTemp.Rows.Count) > 0 Then
                FillCollection(l_dtTemp)
            End If
            l_dICCRem = Nothing
            GetRecords = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", g_modName)
        End Try
    End Function

    Private Sub FillCollection(ByRef strList As DataTable)
        Try
            Dim DataRow As DataRow

            ' Clearing first makes a reload replace the old records instead of adding to them; an
            ' empty or missing table leaves the list empty.
            RemoveContents()
            If strList Is Nothing OrElse strList.Rows.Count = 0 Then Return
            For Each DataRow In strList.Rows
                ' Columns are read by position, apart from the two pattern columns. Val turns text
                ' into a number and gives 0 for text that is not numeric, so "12.5x" becomes 12.5.
                ' Appending "" to a pattern value makes a DBNull read as 0. FormCReceived is not
                ' passed, so it stays 0.
                Call Add(Val(DataRow(0).ToString) _
                      , CInt(Val(DataRow(2).ToString)) _
                      , Val(DataRow(37).ToString) _
                      , Val(DataRow(4).ToString) _
                      , Val(DataRow(5).ToString) _
                      , Val(DataRow(7).ToString) _
                      , Val(DataRow(6).ToString) _
                      , Val(DataRow(8).ToString) _
                      , Val(DataRow(9).ToString) _
                      , Val(DataRow(10).ToString) _
                      , Val(DataRow(11).ToString) _
                      , Val(DataRow(12).ToString) _
                      , Val(DataRow(13).ToString) _
                      , Val(DataRow(14).ToString) _
                      , Val(DataRow("CommissionPattern") & "") _
                      , Val(DataRow("PostagePattern") & "") _
                    )
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollection", g_modName)
        End Try
    End Sub

    Public Sub RemoveContents()
        Dim i As Object
        Try
            If mColICCRem.Count > 0 Then
                ' Counting down keeps every remaining position valid while items shift; with three
                ' items it removes positions 3, 2 and 1.
                For i = mColICCRem.Count To 1 Step -1
                    Call Delete(i)
                Next i
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try
    End Sub

End Class
