' Holds one RTGS charge pattern row in properties and moves it to and from the dRTGSChargesPattern
' data class. GetRecord loads the first row the data class returns through FillProperties.
' InsertUpdateRecord fetches the same table, builds a new row from the properties through FillRs
' and hands the whole table back to be saved. CheckRecord and DeleteRecord act on a
' FromTime/ToTime pair and turn the count the data class returns into a Boolean. Each public
' method creates its own data-class instance, so only rsMain and the property fields keep state
' between calls.
Option Strict Off
Option Explicit On
Public Class bRTGSChargesPattern
	Inherits BusinessCommon
	
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRTGSChargesPattern"
	
	Private mvarFromTime As Integer
	Private mvarToTime As Integer
	Private mvarChargeCode As String
	Private mvarChargesNo As Short
	''' <summary>
	''' Held as Decimal while the Entry_Operator property is typed String; with Option Strict Off
	''' the value is converted implicitly on each get and set.
	''' </summary>
	Private mvarOperator As Decimal
	Private mvarEntryDate As Object
	Private mvarStatus As Integer
	Private mvarEntryNode As Integer
	
	''' <summary>
	''' Table last returned by the data class; FillProperties reads only its first row.
	''' </summary>
	Private rsMain As DataTable
	
	Public mLcControl As bRTGSChargesPattern
    Public ErrorStr As String
    Property FromTime() As Integer
        Get
            FromTime = mvarFromTime
        End Get
        Set(ByVal Value As Integer)
            mvarFromTime = Value
        End Set
    End Property
    Property ToTime() As Integer
        Get
            ToTime = mvarToTime
        End Get
        Set(ByVal Value As Integer)
            mvarToTime = Value
        End Set
    End Property
    Property ChargeCode() As String
        Get
            ChargeCode = mvarChargeCode
        End Get
        Set(ByVal Value As String)
            mvarChargeCode = Value
        End Set
    End Property
    Property ChargesNo() As Short
        Get
            ChargesNo = mvarChargesNo
        End Get
        Set(ByVal Value As Short)
            mvarChargesNo = Value
        End Set
    End Property
    Property Entry_Operator() As String
        Get
            Entry_Operator = mvarOperator
        End Get
        Set(ByVal Value As String)
            mvarOperator = Value
        End Set
    End Property
    Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property
    Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property
	
	''' <summary>
	''' Copies row 0 of rsMain into the properties, turning DBNull into 0 or an empty string and a
	''' non-date EntryDate into DBNull. rsMain must hold at least one row, which GetRecord checks
	''' before calling.
	''' </summary>
	Private Sub FillProperties()
		Try
			With rsMain
				FromTime = IIf(IsDBNull(.Rows(0)("FromTime")), 0, .Rows(0)("FromTime"))
				ToTime = IIf(IsDBNull(.Rows(0)("ToTime")), 0, .Rows(0)("ToTime"))
				ChargeCode = IIf(IsDBNull(.Rows(0)("ChargeCode")), "", .Rows(0)("ChargeCode"))
				ChargesNo = IIf(IsDBNull(.Rows(0)("ChargesNo")), 0, .Rows(0)("ChargesNo"))
				Entry_Operator = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
				EntryDate = IIf(Not IsDate(.Rows(0)("EntryDate")), DBNull.Value, .Rows(0)("EntryDate"))
				Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub
    ''' <summary>
    ''' Reverse of FillProperties: 0 or an empty string becomes DBNull, so a FromTime of 0 is stored
    ''' as null rather than 0.
    ''' </summary>
    Private Sub FillRs(ByRef dr As DataRow)
        Try
            With dr
                .Item("FromTime") = IIf(FromTime = 0, DBNull.Value, FromTime)
                .Item("ToTime") = IIf(ToTime = 0, DBNull.Value, ToTime)
                .Item("ChargeCode") = IIf(ChargeCode = "", DBNull.Value, ChargeCode)
                .Item("ChargesNo") = IIf(ChargesNo = 0, DBNull.Value, ChargesNo)
                .Item("Operator") = IIf(Entry_Operator = 0, DBNull.Value, Entry_Operator)
                .Item("EntryDate") = IIf(Not IsDate(EntryDate), DBNull.Value, EntryDate)
                ' Status is always stored as 0, whatever the Status property holds.
                .Item("Status") = 0
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
	''' <summary>
	''' Returns True and fills the properties when the data class yields at least one row; with no
	''' rows nothing is assigned, so it returns False and the properties keep their old values.
	''' </summary>
	Public Function GetRecord() As Boolean
		Dim rsTemp As Solroza.Banking.CBS.CBSData.dRTGSChargesPattern
		Try
			rsTemp = New Solroza.Banking.CBS.CBSData.dRTGSChargesPattern
			rsMain = rsTemp.GetRecord
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				
				GetRecord = True
				Exit Function
			End If
			
			rsTemp = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
    End Function

    ''' <summary>
    ''' Always appends a new row and never edits an existing one; the fetched table, with the added
    ''' row, is passed whole to the data class, whose result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord() As Boolean
        Dim rsTemp As CBSData.dRTGSChargesPattern
        Try
            rsTemp = New CBSData.dRTGSChargesPattern
            rsMain = rsTemp.GetRecord
            Dim rNewRow As DataRow
            rNewRow = rsMain.NewRow
            FillRs(rNewRow)
            rsMain.Rows.Add(rNewRow)
            InsertUpdateRecord = rsTemp.InsertUpdateRecord(rsMain)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True only when the data class reports a count above zero for the pair; zero or less falls
    ''' through to the default False.
    ''' </summary>
    Public Function CheckRecord(ByVal pFromTime As Integer, ByVal pToTime As Integer) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dRTGSChargesPattern
        Try
            rsTemp = New Solroza.Banking.CBS.CBSData.dRTGSChargesPattern
            If rsTemp.CheckRecord(pFromTime, pToTime) > 0 Then
                CheckRecord = True
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRecord", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as CheckRecord: a positive count from the delete gives True, anything else
    ''' False.
    ''' </summary>
    Public Function DeleteRecord(ByVal pFromTime As Integer, ByVal pToTime As Integer) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dRTGSChargesPattern
        Try
            rsTemp = New Solroza.Banking.CBS.CBSData.dRTGSChargesPattern
            If rsTemp.DeleteRecord(pFromTime, pToTime) > 0 Then
                DeleteRecord = True
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

End Class
