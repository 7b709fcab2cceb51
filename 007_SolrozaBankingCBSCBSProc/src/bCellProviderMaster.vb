' Holds one cell provider record, with a Short code and a description, and moves it between its
' properties and the first row of a DataTable read and saved through dCellProviderMaster.
' GetRecord loads a row and fills the properties. InsertUpdateRecord writes the properties back
' into that row and saves it, logging a description change on update or a new-code entry on
' insert. The shared rsMain table links these calls, so an update after GetRecord is compared
' against the loaded row. Every public method rethrows any error wrapped by LANVOVEXError with its
' method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Imports Solroza.Banking.CBS.CBSData
Public Class bCellProviderMaster
    Inherits BusinessCommon
	
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCellProviderMaster"
	
	Private mvarCode As Short
	Private mvarDescr As String
	Public Operator_Renamed As Integer
	Public NodeId As Integer
	
	''' <summary>
	''' Last table returned by dCellProviderMaster.GetRecord, or the added row after an insert;
	''' FillProperties, FillRs and RecordChanges read only Rows(0), so it must hold at least one row
	''' when they run.
	''' </summary>
	Dim rsMain As DataTable


	
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = value
        End Set
    End Property
	
	
    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = value
        End Set
    End Property
	
	
	Private Sub FillProperties()
		Try
			
			With rsMain
                ' Null columns become 0 and "", so the properties never hold DBNull.
                Code = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))
                Descr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))

				
			End With
			
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub
	
	
	Private Sub FillRs()
		Try
			
			With rsMain
				.Rows(0)("Code") = Code
                ' Mirror of FillProperties: an empty Descr is stored as DBNull, which reads back
                ' as "", so an empty description round-trips unchanged.
                .Rows(0)("Descr") = IIf(Descr = "", DBNull.Value, Descr)

				
			End With
			
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
    End Sub
	
	Public Function GetRecord(ByVal pCode As Short) As Boolean
        Dim mObj As dCellProviderMaster

		Try

            mObj = New dCellProviderMaster
            rsMain = mObj.GetRecord(pCode, "")
			
			' With no matching row the function ends without setting its value and returns False,
			' the properties keep their earlier values, and rsMain is left holding the empty
			' table.
			If rsMain.Rows.Count <> 0 Then
				
				FillProperties()

                GetRecord = True
                Exit Function
			End If
			
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            mObj = Nothing
        End Try
	End Function
	
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim mObj As dCellProviderMaster
        Dim rsTemp As DataRow

		
		
		Try

            mObj = New dCellProviderMaster

            ' With no row loaded yet, the record is fetched by the current Code; the properties
            ' keep the values the caller set. An update of a Code with no stored row then fails in
            ' FillRs at Rows(0).
            If rsMain Is Nothing Then
                rsMain = mObj.GetRecord(Code, "")
            End If

            ' An add clears the rows held before, so the added row is the row 0 that FillRs fills.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rsTemp = rsMain.NewRow
                rsMain.Rows.Add(rsTemp)
            Else
                ' Runs before FillRs, so row 0 still holds the stored Descr to compare with the
                ' new one.
                Call RecordChanges()
            End If
			
			Call FillRs()
			
			InsertUpdateRecord = mObj.InsertUpdateRecord(rsMain)
			' Reads the saved row back into the properties, applying the same null mapping as
			' GetRecord.
			Call FillProperties()
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Inserts log a single entry keyed by the new Code, while updates are logged field
                ' by field in RecordChanges.
                Call ADDChangeHistory(9999, "CellProviderMaster", "Code", CStr(Code), "New Code " & CStr(Code), Code, 0, Operator_Renamed, Operator_Renamed, 1, CShort(NodeId), Code, 0.0, Nothing, Nothing, 0)
            End If

		    Exit Function
		
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            mObj = Nothing
        End Try
	End Function
	
    Private Sub RecordChanges()
        Dim Changed As Boolean
        Dim RetVal As Object
        Dim ChangeNo As Integer
        Dim bChangeHis As bChangeHistory
        Dim mvarOldDescr As String


        Try

            RetVal = New DataCommon().getBankWorkingDate()

            ' One batch number is drawn on each call, even when no field turns out to differ.
            ChangeNo = CInt(New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))

            With rsMain

                mvarOldDescr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))

            End With

            bChangeHis = New bChangeHistory

            ' Only Descr is compared; for example, a stored DBNull read as "" against a new ""
            ' counts as no change, so no entry is added.
            If mvarOldDescr <> Descr Then
                Changed = True
                bChangeHis.AddChanges(9999, ChangeNo, "CellProviderMaster", "Descr", mvarOldDescr, "Old Descr: " & mvarOldDescr, Descr, "New Descr: " & Descr, 0.0, 0, RetVal, Operator_Renamed, Operator_Renamed, 1, CShort(NodeId), DBNull.Value, mvarCode, 0.0, 0, Nothing)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
	
	Public Function GetList() As DataTable
        Dim mObj As dCellProviderMaster

		Try
			

            mObj = New dCellProviderMaster
            GetList = mObj.GetList()

            Exit Function



        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            mObj = Nothing
        End Try
	End Function
	''' <summary>
	''' Passes the data layer's next code straight through; like the other public methods it uses a
	''' fresh dCellProviderMaster that is released in Finally.
	''' </summary>
	Public Function GetNextCode() As Long
        Dim mObj As dCellProviderMaster
        Try

            mObj = New dCellProviderMaster
            GetNextCode = mObj.GetNextCode()

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        Finally
            mObj = Nothing
        End Try
    End Function

End Class
