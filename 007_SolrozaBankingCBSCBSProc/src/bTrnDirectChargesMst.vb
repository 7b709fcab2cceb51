' Holds one direct-charges master row: a charge number, charge text, PLAcNo, operator, entry time
' and status. GetRecord loads a row by Auto through a single dTrnDirectChargesMst kept for the
' object's lifetime, stores it in rsMain and copies row 0 into the backing fields.
' InsertUpdateRecord writes those fields back into row 0 and sends the table to the same data
' object, so an update needs an earlier successful GetRecord. GetList, GetAccountNo and
' GetChargesNo are pass-through queries that each create their own data object and leave rsMain
' and the properties untouched.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData


Public Class bTrnDirectChargesMst : Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnDirectChargesMst"

    'local variable to hold the result from CBS Data layer call
    Private rsMain As DataTable

    'local variables to hold property values
    Private mvarAuto As Integer
    Private mvarChargesNo As Integer
    Private mvarCharges As String
    Private mvarPLAcNo As Double
    Private mvarOpr As Integer
    ''' <summary>
    ''' Kept as Object and converted with GetDateFromDB when loaded and GetDateForDB when saved.
    ''' </summary>
    Private mvarEntryTime As Object
    Private mvarStatus As Short

    'Data Object
    Private __objData As New dTrnDirectChargesMst

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '// holds the BO error string
    Public ErrorStr As String
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private ReadOnly Property objData() As dTrnDirectChargesMst
        Get
            ' GetRecord and InsertUpdateRecord share this one data object, which is created with
            ' the instance.
            objData = __objData
        End Get
    End Property

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property ChargesNo() As Integer
        Get
            ChargesNo = mvarChargesNo
        End Get
        Set(ByVal Value As Integer)
            mvarChargesNo = Value
        End Set
    End Property
    Public Property Charges() As String
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As String)
            mvarCharges = Value
        End Set
    End Property
    Public Property PLAcNo() As Double
        Get
            PLAcNo = mvarPLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarPLAcNo = Value
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Name: FillProperties
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub FillProperties()
        Try
            ' A missing or empty table is a silent no-op, leaving the backing fields unchanged.
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub
    ''' <summary>
    ''' A DBNull in any column throws under these late-bound conversions, and the error is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)

        Try
            If IsNothing(dr) Then Exit Sub

            mvarAuto = dr.Item("Auto")
            mvarChargesNo = dr.Item("ChargesNo")
            mvarCharges = CStr(dr.Item("Charges"))
            mvarPLAcNo = dr.Item("PLAcNo")
            mvarOpr = dr.Item("Opr")
            mvarEntryTime = GetDateFromDB(dr.Item("EntryTime"))
            ' CInt result is narrowed into the Short field by the assignment; a value outside the
            ' Short range throws.
            mvarStatus = CInt(dr.Item("Status"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Name: FillRs
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub FillRs()

        Try
            'If recordset is nothing then exit
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillRs(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    Private Sub FillRs(ByVal dr As DataRow)

        Try
            'If recordset is nothing then exit
            If IsNothing(dr) Then Exit Sub

            ' Auto is not written back, so an updated row keeps its loaded key and an inserted
            ' row's Auto stays as the table gives it.
            dr.Item("ChargesNo") = mvarChargesNo
            dr.Item("Charges") = mvarCharges
            dr.Item("PLAcNo") = mvarPLAcNo
            dr.Item("Opr") = mvarOpr
            dr.Item("EntryTime") = GetDateForDB(mvarEntryTime)
            dr.Item("Status") = mvarStatus

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Name: GetRecord
    'Parameters: 
    '   1. Primary Key    
    'Purpose : Instantiate a data object, 
    '          call the GetRecord method in the data object and
    '          fill data from the record set
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Public Function GetRecord(ByVal pAutoNo As Long) As Boolean

        Dim bAns As Boolean = False
        Try

            rsMain = objData.GetRecord(pAutoNo)

            ' A Nothing result and an empty table are handled the same way: ErrorStr gets the
            ' Trn0551 business message and False is returned.
            If IsNothing(rsMain) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            If rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            bAns = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

        Return bAns

    End Function


    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Name: GetList
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Public Function GetList() As DataTable

        Try
            ' A separate data object is created for each call; the list is returned as the data
            ' layer gives it.
            Dim o As New dTrnDirectChargesMst
            GetList = o.GetList

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetAccountNo(ByVal iAuto As Integer) As Long

        Try
            Dim o As New CBSData.dTrnDirectChargesMst
            ' Returns the data layer's value for the given Auto as a Long, without loading the row
            ' into rsMain.
            GetAccountNo = o.GetAccountNo(iAuto)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountNo", gModuleName)
        End Try

    End Function

    Public Function GetChargesNo(ByVal iAuto As Integer) As Long

        Try
            Dim o As New CBSData.dTrnDirectChargesMst
            ' Same pattern as GetAccountNo: a fresh data object answers for the given Auto, and no
            ' state in this object changes.
            GetChargesNo = o.GetChargesNo(iAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountNo", gModuleName)
        End Try


    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Try
            ' A new table has no rows, so an update without an earlier GetRecord makes FillRs
            ' write nothing, and an empty table is sent on.
            If IsNothing(rsMain) Then rsMain = New DataTable

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Looking up key 0 supplies a table with the data layer's columns. Because FillRs
                ' fills Rows(0), the new row is the one written only when this lookup finds
                ' nothing. That empty lookup also leaves the Trn0551 message in ErrorStr.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()

            ' The data layer's Boolean result is the method's result.
            Return objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function



End Class
