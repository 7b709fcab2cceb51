' Loads and saves the default-values record for a customer base type through a
' dCustomerDefaultValues data object. GetRecord puts the fetched table in rsMain and copies its
' first row into the properties with FillProperties. InsertUpdateRecord writes the properties back
' into rsMain with FillRs, then passes the table to the data layer to be saved.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bCustomerDefaultValues
	Inherits BusinessCommon
	
	
	Public Function GetRecord(ByVal pCustBaseType As Short) As Boolean
        Dim TH As dCustomerDefaultValues
		
		Try
            TH = New dCustomerDefaultValues
			
			rsMain = TH.GetRecord(pCustBaseType)
			
			GetRecord = False
			
            ' Returns False when the data layer gives back nothing or an empty table, and the
            ' properties then keep their earlier values.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

            TH = Nothing

		Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function
	
	
	Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim TH As dCustomerDefaultValues
        Dim r As DataRow
		
		Try
            TH = New dCustomerDefaultValues
			
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' For an insert, type 0 is fetched only for its column layout. Clear then drops
                ' any rows, so the blank row added next is the only one FillRs fills.
                rsMain = TH.GetRecord(0)
                rsMain.Clear()
                r = rsMain.NewRow
                rsMain.Rows.Add(r)
            End If

            FillRs()
            InsertUpdateRecord = TH.InsertUpdateRecord(rsMain)

		Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		Finally
			TH = Nothing
		End Try
	End Function
End Class
