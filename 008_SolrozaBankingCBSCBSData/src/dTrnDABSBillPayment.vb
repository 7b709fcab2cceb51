Imports System.Data.Common

''' <summary>
''' D.B Operation class TrnDABSBillPayment table.
''' </summary>
''' <remarks></remarks>
Public Class dTrnDABSBillPayment
	Inherits DataCommon

	Public UniqueID As Double
	Public TrnDate As Date
	Public TDBatchNumber As Integer
	Public ScrollID As Integer
	Public DebitAcNo As Double
	Public CreditAcno As Double
	Public Amount As Decimal
	Public Particulars As String
	Public PaymentRefNo As String
	Public CustomerName As String
	Public Opr As String
	Public EntryTime As Date

	Sub New()



	End Sub

#Region "Methods"

	Public Function InsertUpdate(ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction) As Boolean
		Try
			Dim strQuery As String


			' auto comes from the sequence SEQ_TrnDABSBillPayment, so each insert takes the
			' next sequence value.
			strQuery = "insert  into TrnDABSBillPayment (auto,UniqueID,TrnDate,TDBatchNumber,ScrollID,DebitAcNo,CreditAcno,Amount,Particulars,PaymentRefNo,CustomerName,Opr,EntryTime) "
			' The four text fields have their quotes doubled so they stay inside their SQL
			' literals. Numbers and dates are appended as they format.
			strQuery = strQuery & "values (SEQ_TrnDABSBillPayment.NextVal," & Me.UniqueID & ",'" & Me.TrnDate.ToString(SQLDATEFORMAT) & "'," & Me.TDBatchNumber & "," & ScrollID & "," & Me.DebitAcNo & "," & Me.CreditAcno & "," & Me.Amount & ",'" & Replace(Me.Particulars, "'", "''") & "','" & Replace(Me.PaymentRefNo, "'", "''") & "','" & Replace(Me.CustomerName, "'", "''") & "','" & Replace(Me.Opr, "'", "''") & "','" & Me.EntryTime.ToString(SQLDATEFORMAT) & "' )"
			ExecuteQuery(strQuery, pConnObj, pTransObj)
			Return True
		Catch ex As Exception
			LANVOVEXError(ex, "InsertUpdate", "dtransaction.TrnDABSBillPayment")
			Throw
		End Try
	End Function

	''' <summary>
	''' Check if the UniueID existed in TrnDABSBillPayment table. This function is used tp check the duplicate data while impporting data from CSV file.
	''' </summary>
	''' <param name="lngUniqueId"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function IsUniqueIdExist(ByVal lngUniqueId As Long) As Boolean
		Try : Dim dt As DataTable
			Dim strQuery As String
			' Any row with this UniqueID counts as already imported, whatever its other
			' columns hold.
			strQuery = "Select *from TrnDABSBillPayment where UniqueID=" & lngUniqueId

			dt = OpenDataTable(strQuery)

			' True on the first match. The number of matching rows does not matter.
			If dt.Rows.Count > 0 Then
				Return True
			Else
				Return False
			End If

		Catch ex As Exception
			LANVOVEXError(ex, "IsUniqueIdExist", "dtransaction.TrnDABSBillPayment")
			Throw
		End Try

	End Function

	''' <summary>
	''' Check the determinations in the TrnDAbsBillPayment table. The determination is condition which consists of amount, payment referencen nunmer and transaction date.
	''' Returns True If all of the amount,refno,trndate  are matching with DB.
	''' </summary>
	''' <param name="decTrnAmount"></param>
	''' <param name="strPaymentRefNo"></param>
	''' <param name="trnDate"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function IsRefNoAmountExist(ByVal decTrnAmount As Decimal, ByVal strPaymentRefNo As String, ByVal trnDate As Date) As Boolean
		Try
			Dim dt As DataTable
			Dim strQuery As String
			' All three must match. The reference is trimmed and compared upper-case, so "
			' ab12 " matches a stored "AB12". Amount must be equal, and trndate is compared to
			' the date string. strPaymentRefNo must not be Nothing.
			strQuery = "Select * from TrnDABSBillPayment where Amount=" & decTrnAmount & " and upper(PaymentRefNo) ='" & strPaymentRefNo.Trim.ToUpper.Replace("'", "''") & "' and  trndate ='" & GetDateStringForSQL(trnDate) & "'"

			dt = OpenDataTable(strQuery)
			If dt.Rows.Count > 0 Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			LANVOVEXError(ex, "IsRefNoAmountExist", "dtransaction.TrnDABSBillPayment")
			Throw
		End Try
	End Function

#End Region
End Class
