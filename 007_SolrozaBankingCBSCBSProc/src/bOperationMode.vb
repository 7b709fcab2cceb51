' Loads one operation-mode record from the data layer into typed properties and writes those
' properties back for saving. GetRecord fetches a DataTable into the shared rsMain field. When
' that table has a row, FillProperties copies row 0 into the properties. InsertUpdateRecord reuses
' the same table if one is loaded, otherwise fetches one for Code, adds a row if it is empty, lets
' FillRs copy the properties into row 0 and hands the table to the data layer. GetJointList and
' GetMinorList return lookup tables straight through.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports iCBSBusiness.businessHelper
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon

Public Class bOperationMode
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError together with the method name, so every wrapped error
    ''' carries both.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOperationMode"
    '**** Property Variables ****
    Private mvarCode As Short
    Private mvarDescr As String
    Private mvarLowerAge As Short
    Private mvarHigherAge As Short
    Private mvarJoint As Short
    Private mvarMinor As Short

#Region " Property Definition "
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property
    Public Property LowerAge() As Short
        Get
            LowerAge = mvarLowerAge
        End Get
        Set(ByVal Value As Short)
            mvarLowerAge = Value
        End Set
    End Property
    Public Property HigherAge() As Short
        Get
            HigherAge = mvarHigherAge
        End Get
        Set(ByVal Value As Short)
            mvarHigherAge = Value
        End Set
    End Property
    Public Property Joint() As Short
        Get
            Joint = mvarJoint
        End Get
        Set(ByVal Value As Short)
            mvarJoint = Value
        End Set
    End Property
    Public Property Minor() As Short
        Get
            Minor = mvarMinor
        End Get
        Set(ByVal Value As Short)
            mvarMinor = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The table and row are kept between calls: GetRecord sets rsMain, and InsertUpdateRecord
    ''' saves through that same table, writing the properties over row 0 of whatever was loaded
    ''' last.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow
    Private Sub FillProperties()
        Try
            ' CShort throws on values outside -32768 to 32767, and the error is rethrown through
            ' LANVOVEXError.
            Code = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("code")), 0, rsMain.Rows(0).Item("code")))
            ' A null description loads as an empty string; IIf returns Object, so CStr is required
            ' under Option Strict.
            Descr = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("descr")), "", rsMain.Rows(0).Item("descr")))
            LowerAge = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("LowerAge")), 0, rsMain.Rows(0).Item("LowerAge")))
            HigherAge = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("HigherAge")), 0, rsMain.Rows(0).Item("HigherAge")))
            Joint = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("Joint")), 0, rsMain.Rows(0).Item("Joint")))
            Minor = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("Minor")), 0, rsMain.Rows(0).Item("Minor")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            ' Rows(0) needs a table with at least one row; on an empty table it throws, and the
            ' error is rethrown through LANVOVEXError.
            dr = rsMain.Rows(0)
            ' Zero numbers are stored as DBNull, the reverse of FillProperties: a null column
            ' loads as 0 and saves back as null, and a property set to 0 also saves as null, e.g.
            ' Joint = 0 writes DBNull to the Joint column.
            dr.Item("code") = IIf(Code = 0, DBNull.Value, Code)
            ' In Visual Basic a Nothing string compares equal to "", so an unset Descr is stored
            ' as DBNull too.
            dr.Item("descr") = IIf(Descr = "", DBNull.Value, Descr)
            dr.Item("LowerAge") = IIf(LowerAge = 0, DBNull.Value, LowerAge)
            dr.Item("HigherAge") = IIf(HigherAge = 0, DBNull.Value, HigherAge)
            dr.Item("Joint") = IIf(Joint = 0, DBNull.Value, Joint)
            dr.Item("Minor") = IIf(Minor = 0, DBNull.Value, Minor)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    'Get Record
    Public Function GetRecord(ByRef StatCode As Short) As Boolean
        Dim objOperationMode As Solroza.Banking.CBS.CBSData.dOperationMode
        Try
            objOperationMode = New Solroza.Banking.CBS.CBSData.dOperationMode
            rsMain = objOperationMode.GetRecord(StatCode, Nothing)

            ' With no rows the properties keep their previous values and the function ends with
            ' its default result, False; rsMain still holds the empty table, so a later
            ' InsertUpdateRecord appends a row to it.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            ' Runs after Return and after a throw alike, so the data-layer reference is dropped on
            ' every path.
            objOperationMode = Nothing
        End Try
    End Function

    'Insert & Update 
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim InsertUpdateRecordRet As Boolean
        Dim objOperationMode As Solroza.Banking.CBS.CBSData.dOperationMode
        Try
            objOperationMode = New Solroza.Banking.CBS.CBSData.dOperationMode
            ' When nothing is loaded yet, the table for Code is fetched without changing the
            ' properties. A new row is appended only when the table is empty. FillRs writes row 0.
            If rsMain Is Nothing Then
                rsMain = objOperationMode.GetRecord(Code, Nothing)
            End If
            If rsMain.Rows.Count = 0 Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            ' The Boolean from the data-layer save is returned unchanged.
            InsertUpdateRecordRet = objOperationMode.InsertUpdateRecord(rsMain)

            Return InsertUpdateRecordRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objOperationMode = Nothing
        End Try
    End Function

    Public Function GetJointList() As DataTable
        Dim objOperationMode As Solroza.Banking.CBS.CBSData.dOperationMode
        Try
            ' Passes the data-layer list through unchanged. Any error is wrapped by LANVOVEXError with
            ' the method name.
            objOperationMode = New Solroza.Banking.CBS.CBSData.dOperationMode
            Return objOperationMode.GetJointList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetJointList", g_modName)
        Finally
            objOperationMode = Nothing
        End Try

    End Function

    Public Function GetMinorList() As DataTable
        Dim objOperationMode As Solroza.Banking.CBS.CBSData.dOperationMode
        Try
            objOperationMode = New Solroza.Banking.CBS.CBSData.dOperationMode
            ' Like GetJointList, returns the data-layer table unchanged and wraps any error with
            ' this method's name.
            Return objOperationMode.GetMinorList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinorList", g_modName)
        Finally
            objOperationMode = Nothing
        End Try
    End Function
End Class
