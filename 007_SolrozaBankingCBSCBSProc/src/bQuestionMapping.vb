' Holds one question-mapping row (a branch grade, 25 question slots, opr, spr, authorised, status
' and an Auto key) and moves it between a data table and typed properties. GetRecord loads the row
' through the data-layer object into rsMain and copies its columns into the properties.
' InsertUpdateRecord copies the properties back into rsMain, saves the table through the same
' data-layer object, and on success reloads the properties. rsMain is the state shared between
' these calls, and FillRs always writes row 0, so a row must exist before saving. GetList returns
' rows for a branch grade without touching rsMain or the properties.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums

Public Class bQuestionMapping
	Inherits BusinessCommon

	''' <summary>
	''' Passed to LANVOVEXError in every catch, together with the method name, so a wrapped
	''' exception records which class and method it came from.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bQuestionMapping"

	''' <summary>
	''' Replaced on each GetRecord call and written by FillRs; only row 0 is ever read or written.
	''' </summary>
	Private rsMain As DataTable
	''' <summary>
	''' Set by GetRecord only when no row is found, and never cleared, so it can still hold an old
	''' message after a later successful call.
	''' </summary>
	Public strError As String
	Private mvarAuto As Integer
	Private mvarBrGrade As Short
	Private mvarQues1 As Short
	Private mvarQues2 As Short
	Private mvarQues3 As Short
	Private mvarQues4 As Short
	Private mvarQues5 As Short
	Private mvarQues6 As Short
	Private mvarQues7 As Short
	Private mvarQues8 As Short
	Private mvarQues9 As Short
	Private mvarQues10 As Short
	Private mvarQues11 As Short
	Private mvarQues12 As Short
	Private mvarQues13 As Short
	Private mvarQues14 As Short
	Private mvarQues15 As Short
	Private mvarQues16 As Short
	Private mvarQues17 As Short
	Private mvarQues18 As Short
	Private mvarQues19 As Short
	Private mvarQues20 As Short
	Private mvarQues21 As Short
	Private mvarQues22 As Short
	Private mvarQues23 As Short
	Private mvarQues24 As Short
	Private mvarQues25 As Short
	Private mvaropr As Integer
	Private mvarspr As Integer
	Private mvarauthorised As Short
	Private mvarstatus As Short
	''' <summary>
	''' Created with each instance; every database read and write in this class goes through it.
	''' </summary>
	Private _ObjData As New CBSData.dQuestionMapping

	''' <summary>
	''' FillRs never writes Auto into the row, so setting this property does not change the row's
	''' key; only GetRecord and a successful save refresh it.
	''' </summary>
	Public Property Auto() As Integer
		Get
			Auto = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property


	''' <summary>
	''' Zero and a null column are treated alike: FillRs stores 0 as DBNull, and FillProperties
	''' reads DBNull back as 0.
	''' </summary>
	Public Property BrGrade() As Short
		Get
			BrGrade = mvarBrGrade
		End Get
		Set(ByVal Value As Short)
			mvarBrGrade = Value
		End Set
	End Property


	''' <summary>
	''' Each question slot follows the same 0-means-null rule as BrGrade. For example, Ques1 = 0 is
	''' saved as a null column and reads back as 0.
	''' </summary>
	Public Property Ques1() As Short
		Get
			Ques1 = mvarQues1
		End Get
		Set(ByVal Value As Short)
			mvarQues1 = Value
		End Set
	End Property


	Public Property Ques2() As Short
		Get
			Ques2 = mvarQues2
		End Get
		Set(ByVal Value As Short)
			mvarQues2 = Value
		End Set
	End Property


	Public Property Ques3() As Short
		Get
			Ques3 = mvarQues3
		End Get
		Set(ByVal Value As Short)
			mvarQues3 = Value
		End Set
	End Property


	Public Property Ques4() As Short
		Get
			Ques4 = mvarQues4
		End Get
		Set(ByVal Value As Short)
			mvarQues4 = Value
		End Set
	End Property


	Public Property Ques5() As Short
		Get
			Ques5 = mvarQues5
		End Get
		Set(ByVal Value As Short)
			mvarQues5 = Value
		End Set
	End Property


	Public Property Ques6() As Short
		Get
			Ques6 = mvarQues6
		End Get
		Set(ByVal Value As Short)
			mvarQues6 = Value
		End Set
	End Property


	Public Property Ques7() As Short
		Get
			Ques7 = mvarQues7
		End Get
		Set(ByVal Value As Short)
			mvarQues7 = Value
		End Set
	End Property


	Public Property Ques8() As Short
		Get
			Ques8 = mvarQues8
		End Get
		Set(ByVal Value As Short)
			mvarQues8 = Value
		End Set
	End Property


	Public Property Ques9() As Short
		Get
			Ques9 = mvarQues9
		End Get
		Set(ByVal Value As Short)
			mvarQues9 = Value
		End Set
	End Property


	Public Property Ques10() As Short
		Get
			Ques10 = mvarQues10
		End Get
		Set(ByVal Value As Short)
			mvarQues10 = Value
		End Set
	End Property


	Public Property Ques11() As Short
		Get
			Ques11 = mvarQues11
		End Get
		Set(ByVal Value As Short)
			mvarQues11 = Value
		End Set
	End Property


	Public Property Ques12() As Short
		Get
			Ques12 = mvarQues12
		End Get
		Set(ByVal Value As Short)
			mvarQues12 = Value
		End Set
	End Property


	Public Property Ques13() As Short
		Get
			Ques13 = mvarQues13
		End Get
		Set(ByVal Value As Short)
			mvarQues13 = Value
		End Set
	End Property


	Public Property Ques14() As Short
		Get
			Ques14 = mvarQues14
		End Get
		Set(ByVal Value As Short)
			mvarQues14 = Value
		End Set
	End Property


	Public Property Ques15() As Short
		Get
			Ques15 = mvarQues15
		End Get
		Set(ByVal Value As Short)
			mvarQues15 = Value
		End Set
	End Property


	Public Property Ques16() As Short
		Get
			Ques16 = mvarQues16
		End Get
		Set(ByVal Value As Short)
			mvarQues16 = Value
		End Set
	End Property


	Public Property Ques17() As Short
		Get
			Ques17 = mvarQues17
		End Get
		Set(ByVal Value As Short)
			mvarQues17 = Value
		End Set
	End Property


	Public Property Ques18() As Short
		Get
			Ques18 = mvarQues18
		End Get
		Set(ByVal Value As Short)
			mvarQues18 = Value
		End Set
	End Property


	Public Property Ques19() As Short
		Get
			Ques19 = mvarQues19
		End Get
		Set(ByVal Value As Short)
			mvarQues19 = Value
		End Set
	End Property


	Public Property Ques20() As Short
		Get
			Ques20 = mvarQues20
		End Get
		Set(ByVal Value As Short)
			mvarQues20 = Value
		End Set
	End Property


	Public Property Ques21() As Short
		Get
			Ques21 = mvarQues21
		End Get
		Set(ByVal Value As Short)
			mvarQues21 = Value
		End Set
	End Property


	Public Property Ques22() As Short
		Get
			Ques22 = mvarQues22
		End Get
		Set(ByVal Value As Short)
			mvarQues22 = Value
		End Set
	End Property


	Public Property Ques23() As Short
		Get
			Ques23 = mvarQues23
		End Get
		Set(ByVal Value As Short)
			mvarQues23 = Value
		End Set
	End Property


	Public Property Ques24() As Short
		Get
			Ques24 = mvarQues24
		End Get
		Set(ByVal Value As Short)
			mvarQues24 = Value
		End Set
	End Property


	Public Property Ques25() As Short
		Get
			Ques25 = mvarQues25
		End Get
		Set(ByVal Value As Short)
			mvarQues25 = Value
		End Set
	End Property


	''' <summary>
	''' Unlike the question slots, opr and spr are Integer, but they follow the same 0-means-null
	''' rule, stored under the columns "Opr" and "spr".
	''' </summary>
	Public Property opr() As Integer
		Get
			opr = mvaropr
		End Get
		Set(ByVal Value As Integer)
			mvaropr = Value
		End Set
	End Property


	Public Property spr() As Integer
		Get
			spr = mvarspr
		End Get
		Set(ByVal Value As Integer)
			mvarspr = Value
		End Set
	End Property


	''' <summary>
	''' Also mapped with 0 as null, so an authorised or status value of 0 cannot be stored as a real
	''' zero.
	''' </summary>
	Public Property authorised() As Short
		Get
			authorised = mvarauthorised
		End Get
		Set(ByVal Value As Short)
			mvarauthorised = Value
		End Set
	End Property


	Public Property status() As Short
		Get
			status = mvarstatus
		End Get
		Set(ByVal Value As Short)
			mvarstatus = Value
		End Set
	End Property


	Private ReadOnly Property ObjData() As CBSData.dQuestionMapping
		Get
			ObjData = _ObjData
		End Get
	End Property

	''' <summary>
	''' Copies row 0 of rsMain into the properties. If rsMain is Nothing it returns and leaves the
	''' properties unchanged. Callers check that a row exists first: GetRecord tests the row count,
	''' and InsertUpdateRecord only calls this after a save.
	''' </summary>
	Private Sub FillProperties()

		If rsMain Is Nothing Then Exit Sub

		With rsMain.Rows(0)
			Try
				' IIf evaluates both branches, which is harmless here because reading a null
				' column just yields DBNull. The Object result is converted to the property's type
				' implicitly, which Option Strict Off allows. For example, DBNull gives 0 and a
				' stored 7 gives 7.
				Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
				BrGrade = IIf(IsDBNull(.Item("BrGrade")), 0, .Item("BrGrade"))
				Ques1 = IIf(IsDBNull(.Item("Ques1")), 0, .Item("Ques1"))
				Ques2 = IIf(IsDBNull(.Item("Ques2")), 0, .Item("Ques2"))
				Ques3 = IIf(IsDBNull(.Item("Ques3")), 0, .Item("Ques3"))
				Ques4 = IIf(IsDBNull(.Item("Ques4")), 0, .Item("Ques4"))
				Ques5 = IIf(IsDBNull(.Item("Ques5")), 0, .Item("Ques5"))
				Ques6 = IIf(IsDBNull(.Item("Ques6")), 0, .Item("Ques6"))
				Ques7 = IIf(IsDBNull(.Item("Ques7")), 0, .Item("Ques7"))
				Ques8 = IIf(IsDBNull(.Item("Ques8")), 0, .Item("Ques8"))
				Ques9 = IIf(IsDBNull(.Item("Ques9")), 0, .Item("Ques9"))
				Ques10 = IIf(IsDBNull(.Item("Ques10")), 0, .Item("Ques10"))
				Ques11 = IIf(IsDBNull(.Item("Ques11")), 0, .Item("Ques11"))
				Ques12 = IIf(IsDBNull(.Item("Ques12")), 0, .Item("Ques12"))
				Ques13 = IIf(IsDBNull(.Item("Ques13")), 0, .Item("Ques13"))
				Ques14 = IIf(IsDBNull(.Item("Ques14")), 0, .Item("Ques14"))
				Ques15 = IIf(IsDBNull(.Item("Ques15")), 0, .Item("Ques15"))
				Ques16 = IIf(IsDBNull(.Item("Ques16")), 0, .Item("Ques16"))
				Ques17 = IIf(IsDBNull(.Item("Ques17")), 0, .Item("Ques17"))
				Ques18 = IIf(IsDBNull(.Item("Ques18")), 0, .Item("Ques18"))
				Ques19 = IIf(IsDBNull(.Item("Ques19")), 0, .Item("Ques19"))
				Ques20 = IIf(IsDBNull(.Item("Ques20")), 0, .Item("Ques20"))
				Ques21 = IIf(IsDBNull(.Item("Ques21")), 0, .Item("Ques21"))
				Ques22 = IIf(IsDBNull(.Item("Ques22")), 0, .Item("Ques22"))
				Ques23 = IIf(IsDBNull(.Item("Ques23")), 0, .Item("Ques23"))
				Ques24 = IIf(IsDBNull(.Item("Ques24")), 0, .Item("Ques24"))
				Ques25 = IIf(IsDBNull(.Item("Ques25")), 0, .Item("Ques25"))
				opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
				spr = IIf(IsDBNull(.Item("spr")), 0, .Item("spr"))
				authorised = IIf(IsDBNull(.Item("authorised")), 0, .Item("authorised"))
				status = IIf(IsDBNull(.Item("status")), 0, .Item("status"))
			Catch ex As Exception
				Throw LANVOVEXError(ex, "FillProperties", gModuleName)
			End Try
		End With

	End Sub
	''' <summary>
	''' The reverse of FillProperties, except that Auto is not written. It requires rsMain to hold a
	''' row 0 with these columns; otherwise the exception is wrapped and rethrown.
	''' </summary>
	Private Sub FillRs()
		Try
			With rsMain.Rows(0)
				' For example, BrGrade = 0 puts DBNull in the column, and BrGrade = 3 stores 3.
				.Item("BrGrade") = IIf(BrGrade = 0, DBNull.Value, BrGrade)
				.Item("Ques1") = IIf(Ques1 = 0, DBNull.Value, Ques1)
				.Item("Ques2") = IIf(Ques2 = 0, DBNull.Value, Ques2)
				.Item("Ques3") = IIf(Ques3 = 0, DBNull.Value, Ques3)
				.Item("Ques4") = IIf(Ques4 = 0, DBNull.Value, Ques4)
				.Item("Ques5") = IIf(Ques5 = 0, DBNull.Value, Ques5)
				.Item("Ques6") = IIf(Ques6 = 0, DBNull.Value, Ques6)
				.Item("Ques7") = IIf(Ques7 = 0, DBNull.Value, Ques7)
				.Item("Ques8") = IIf(Ques8 = 0, DBNull.Value, Ques8)
				.Item("Ques9") = IIf(Ques9 = 0, DBNull.Value, Ques9)
				.Item("Ques10") = IIf(Ques10 = 0, DBNull.Value, Ques10)
				.Item("Ques11") = IIf(Ques11 = 0, DBNull.Value, Ques11)
				.Item("Ques12") = IIf(Ques12 = 0, DBNull.Value, Ques12)
				.Item("Ques13") = IIf(Ques13 = 0, DBNull.Value, Ques13)
				.Item("Ques14") = IIf(Ques14 = 0, DBNull.Value, Ques14)
				.Item("Ques15") = IIf(Ques15 = 0, DBNull.Value, Ques15)
				.Item("Ques16") = IIf(Ques16 = 0, DBNull.Value, Ques16)
				.Item("Ques17") = IIf(Ques17 = 0, DBNull.Value, Ques17)
				.Item("Ques18") = IIf(Ques18 = 0, DBNull.Value, Ques18)
				.Item("Ques19") = IIf(Ques19 = 0, DBNull.Value, Ques19)
				.Item("Ques20") = IIf(Ques20 = 0, DBNull.Value, Ques20)
				.Item("Ques21") = IIf(Ques21 = 0, DBNull.Value, Ques21)
				.Item("Ques22") = IIf(Ques22 = 0, DBNull.Value, Ques22)
				.Item("Ques23") = IIf(Ques23 = 0, DBNull.Value, Ques23)
				.Item("Ques24") = IIf(Ques24 = 0, DBNull.Value, Ques24)
				.Item("Ques25") = IIf(Ques25 = 0, DBNull.Value, Ques25)
				.Item("Opr") = IIf(opr = 0, DBNull.Value, opr)
				.Item("spr") = IIf(spr = 0, DBNull.Value, spr)
				.Item("authorised") = IIf(authorised = 0, DBNull.Value, authorised)
				.Item("status") = IIf(status = 0, DBNull.Value, status)
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub
	''' <summary>
	''' Returns False and sets strError from resource message "Trn0551" when the data layer returns
	''' Nothing or an empty table. In that case the properties keep their previous values.
	''' </summary>
	Public Function GetRecord(ByVal pAuto As Integer) As Boolean
		Try
			' rsMain is replaced even when the result is empty. InsertUpdateRecord relies on this
			' to get a fresh table before adding a row.
			rsMain = ObjData.GetRecord(pAuto, Nothing)
			If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
				strError = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
				Return False
			End If
			FillProperties()
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function


	''' <summary>
	''' In any mode other than Insert, the row saved is row 0 of whatever rsMain already holds, so
	''' GetRecord must have loaded it first. If rsMain was Nothing, the empty table created below
	''' has no row 0, and FillRs throws.
	''' </summary>
	Public Function InsertUpdateRecord(ByVal UpDateMode As EnumClass.DataUpdateEnum) As Boolean
		Try
			If IsNothing(rsMain) Then rsMain = New DataTable
			If UpDateMode = EnumClass.DataUpdateEnum.Insert Then
				' Called only for its effect of replacing rsMain with the table returned for key
				' 0. Its Boolean result and any strError it sets are ignored, and a new row is
				' then added to that table.
				GetRecord(0)
				rsMain.Rows.Add(rsMain.NewRow)
			End If
			FillRs()
			' The method returns the data layer's save result unchanged. A False result leaves the
			' properties as the caller set them.
			InsertUpdateRecord = ObjData.InsertUpdateRecord(rsMain)
			If InsertUpdateRecord Then
				' Reloads row 0 after a successful save, so the properties, including Auto,
				' reflect whatever the data layer left in the table.
				FillProperties()
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
	End Function


       ''' <summary>
       ''' Passes the grade straight to the data layer and returns its table. Failures are wrapped
       ''' and rethrown rather than returned as Nothing.
       ''' </summary>
       Public Function GetList(ByVal mBrGrade As Short) As DataTable
           'Return         :   The Matching Record(s) in the form of a DataTable
           Dim rsTemp As DataTable = Nothing
           Try
               rsTemp = ObjData.GetList(mBrGrade)
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetList", gModuleName)
           End Try
           Return rsTemp
       End Function

End Class
