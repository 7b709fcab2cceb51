' Holds one customer's delivery-channel record: a code, an activation date, and three sets of
' level, password and access date, each kept in a field behind a property. GetRecord loads rsMain
' from dCustomerDelChnls and copies row 0 into the fields with FillProperties. InsertUpdateRecord
' copies the fields back into row 0 with FillRs and gives the table to the data layer. rsMain is
' shared state, and FillRs needs it to hold a row 0, so an update must follow a GetRecord on the
' same instance that found a row. An insert builds its own row. Each method rethrows its errors
' through LANVOVEXError with its own name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bCustomerDelChnls
	Inherits BusinessCommon
	
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerDelChnls"
	
	Private mvarCode As Integer
	''' <summary>
	''' The date fields are Object so they can hold DBNull.Value as well as a date.
	''' </summary>
	Private mvarActivationDate As Object
	Private mvarLevel1 As String
	Private mvarPassword1 As String
	Private mvarAccessDate1 As Object
	Private mvarLevel2 As String
	Private mvarPassword2 As String
	Private mvarAccessDate2 As Object
	Private mvarLevel3 As String
	Private mvarPassword3 As String
	Private mvarAccessDate3 As Object
	
	
	''' <summary>
	''' This is the table last fetched or built, and its row 0 is the record that the properties
	''' mirror.
	''' </summary>
	Private rsMain As DataTable
	
	Public Property Code() As Integer
		
		Get
			Code = mvarCode
		End Get
		
		Set(ByVal Value As Integer)
			mvarCode = Value
		
		End Set
	End Property
	
	Public Property ActivationDate() As Object
		
		Get
			ActivationDate = mvarActivationDate
		End Get
		
		Set(ByVal Value As Object)
			mvarActivationDate = Value
		
		End Set
	End Property
	
	Public Property Level1() As String
		
		Get
			Level1 = mvarLevel1
		End Get
		
		Set(ByVal Value As String)
			mvarLevel1 = Value
		
		End Set
	End Property
	
	Public Property Password1() As String
		
		Get
			Password1 = mvarPassword1
		End Get
		
		Set(ByVal Value As String)
			mvarPassword1 = Value
		
		End Set
	End Property
	
	Public Property AccessDate1() As Object
		
		Get
			AccessDate1 = mvarAccessDate1
		End Get
		
		Set(ByVal Value As Object)
			mvarAccessDate1 = Value
		
		End Set
	End Property
	
	Public Property Level2() As String
		
		Get
			Level2 = mvarLevel2
		End Get
		
		Set(ByVal Value As String)
			mvarLevel2 = Value
		
		End Set
	End Property
	
	Public Property Password2() As String
		
		Get
			Password2 = mvarPassword2
		End Get
		
		Set(ByVal Value As String)
			mvarPassword2 = Value
		
		End Set
	End Property
	
	Public Property AccessDate2() As Object
		
		Get
			AccessDate2 = mvarAccessDate2
		End Get
		
		Set(ByVal Value As Object)
			mvarAccessDate2 = Value
		
		End Set
	End Property
	
	Public Property Level3() As String
		
		Get
			Level3 = mvarLevel3
		End Get
		
		Set(ByVal Value As String)
			mvarLevel3 = Value
		
		End Set
	End Property
	
	Public Property Password3() As String
		
		Get
			Password3 = mvarPassword3
		End Get
		
		Set(ByVal Value As String)
			mvarPassword3 = Value
		
		End Set
	End Property
	
	Public Property AccessDate3() As Object
		
		Get
			AccessDate3 = mvarAccessDate3
		End Get
		
		Set(ByVal Value As Object)
			mvarAccessDate3 = Value
		
		End Set
	End Property
	
	Private Sub FillProperties()
		
		Try
			
			With rsMain
                ' Database nulls become 0 for Code and "" for the strings. The dates stay DBNull,
                ' so callers must test for DBNull rather than Nothing. Option Strict Off lets the
                ' Object from IIf convert implicitly.
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                ActivationDate = IIf(IsDBNull(.Rows(0).Item("ActivationDate")), System.DBNull.Value, .Rows(0).Item("ActivationDate"))
                Level1 = IIf(IsDBNull(.Rows(0).Item("Level1")), "", .Rows(0).Item("Level1"))
                Password1 = IIf(IsDBNull(.Rows(0).Item("Password1")), "", .Rows(0).Item("Password1"))
                AccessDate1 = IIf(IsDBNull(.Rows(0).Item("AccessDate1")), System.DBNull.Value, .Rows(0).Item("AccessDate1"))
                Level2 = IIf(IsDBNull(.Rows(0).Item("Level2")), "", .Rows(0).Item("Level2"))
                Password2 = IIf(IsDBNull(.Rows(0).Item("Password2")), "", .Rows(0).Item("Password2"))
                AccessDate2 = IIf(IsDBNull(.Rows(0).Item("AccessDate2")), System.DBNull.Value, .Rows(0).Item("AccessDate2"))
                Level3 = IIf(IsDBNull(.Rows(0).Item("Level3")), "", .Rows(0).Item("Level3"))
                Password3 = IIf(IsDBNull(.Rows(0).Item("Password3")), "", .Rows(0).Item("Password3"))
                AccessDate3 = IIf(IsDBNull(.Rows(0).Item("AccessDate3")), System.DBNull.Value, .Rows(0).Item("AccessDate3"))

            End With

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
		
	End Sub
	
	Private Sub FillRs()
		
		Try
			
			With rsMain
				' This reverses the read mapping: a Code of 0 is stored as null. For example, a
				' row read with a null Code gives Code 0, which is written back as null. Dates are
				' written exactly as held, so a DBNull read in goes back out as DBNull.
				.Rows(0).Item("Code") = IIf(Code = 0, System.DBNull.Value, Code)
				.Rows(0).Item("ActivationDate") = ActivationDate
                .Rows(0).Item("Level1") = IIf(Level1 = "", "", Level1)
                .Rows(0).Item("Password1") = IIf(Password1 = "", "", Password1)
				.Rows(0).Item("AccessDate1") = AccessDate1
                .Rows(0).Item("Level2") = IIf(Level2 = "", "", Level2)
                .Rows(0).Item("Password2") = IIf(Password2 = "", "", Password2)
				.Rows(0).Item("AccessDate2") = AccessDate2
                .Rows(0).Item("Level3") = IIf(Level3 = "", "", Level3)
                .Rows(0).Item("Password3") = IIf(Password3 = "", "", Password3)
				.Rows(0).Item("AccessDate3") = AccessDate3
				
			End With
			
		Catch ex As System.Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
		
	End Sub
	
	
	''' <summary>
	''' The second argument is always passed as "". With no rows the function returns its default
	''' False and leaves the properties unchanged.
	''' </summary>
	Public Function GetRecord(ByVal pCustId As Short) As Boolean
        Dim TH As dCustomerDelChnls

		Try
			
            TH = New dCustomerDelChnls
            rsMain = TH.GetRecord(pCustId, "")

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            TH = Nothing
        End Try
    End Function
	
	Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim TH As dCustomerDelChnls
		
		Try
			
            TH = New dCustomerDelChnls
            ' When nothing has been loaded yet, GetRecord(0) fetches a table for id 0 so rsMain
            ' has the columns that NewRow and FillRs need. If id 0 does return a row,
            ' FillProperties also copies that row into the properties at this point.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            ' For an insert, the existing rows are removed and one blank row is added for FillRs
            ' to fill. For any other mode, row 0 as loaded is overwritten in place.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim r As DataRow
                rsMain.Rows.Clear()
                r = rsMain.NewRow
                rsMain.Rows.Add(r)
            End If

            FillRs()
            ' The data layer's result is returned unchanged as this method's result.
            InsertUpdateRecord = TH.InsertUpdateRecord(rsMain)

            Return InsertUpdateRecord
			
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            TH = Nothing
        End Try
    End Function
End Class
