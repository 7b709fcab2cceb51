' Keeps one photo and signature upload request record in typed properties and moves it between
' those properties and a DataTable held in rsMain. GetRecord asks the data-layer class for a
' record by its Auto key and, when a row comes back, copies its columns into the properties
' through FillProperties. InsertUpdateRecord goes the other way: FillRs copies the properties into
' the first row of rsMain, and the whole table is handed to the data layer to save. Because both
' paths share rsMain, an update should come after a GetRecord that loaded the row. Every method
' wraps an exception with LANVOVEXError, passing its own name and gModuleName, and rethrows it.
Option Explicit On
Imports System.Data
Imports System.Math

Public Class bPhotoSignUploadReq
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bPhotoSignUploadReq"
    ''' <summary>
    ''' Table last returned by the data layer. FillProperties reads only its first row, FillRs
    ''' writes only its first row, and InsertUpdateRecord saves the whole table.
    ''' </summary>
    Dim rsMain As DataTable
    Dim mvarAuto As Integer
    Dim mvarReason As String ''Member variable for property Reason
    Dim mvarRequestOpr As Integer ''Member variable for property RequestOpr
    ''' <summary>
    ''' The three date fields are Object rather than Date so they can hold DBNull when no date is
    ''' set.
    ''' </summary>
    Dim mvarValidUpto As Object ''Member variable for property ValidUpto
    Dim mvarAutho1 As Integer ''Member variable for property Autho1
    Dim mvarAutho2 As Integer ''Member variable for property Autho2
    Dim mvarAutho1DateTime As Object ''Member variable for property Autho1DateTime
    Dim mvarAutho2DateTime As Object ''Member variable for property Autho2DateTime
    Dim mvarStatus As Short ''Member variable for property Status
    Dim mvarEntryNode As Integer ''Member variable for property EntryNode
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property Reason() As String
        Get
            Reason = mvarReason
        End Get
        Set(ByVal Value As String)
            mvarReason = Value
        End Set
    End Property
    Public Property RequestOpr() As Integer
        Get
            RequestOpr = mvarRequestOpr
        End Get
        Set(ByVal Value As Integer)
            mvarRequestOpr = Value
        End Set
    End Property
    Public Property ValidUpto() As Object
        Get
            ValidUpto = mvarValidUpto
        End Get
        Set(ByVal Value As Object)
            mvarValidUpto = Value
        End Set
    End Property
    Public Property Autho1() As Integer
        Get
            Autho1 = mvarAutho1
        End Get
        Set(ByVal Value As Integer)
            mvarAutho1 = Value
        End Set
    End Property
    Public Property Autho2() As Integer
        Get
            Autho2 = mvarAutho2
        End Get
        Set(ByVal Value As Integer)
            mvarAutho2 = Value
        End Set
    End Property
    Public Property Autho1DateTime() As Object
        Get
            Autho1DateTime = mvarAutho1DateTime
        End Get
        Set(ByVal Value As Object)
            mvarAutho1DateTime = Value
        End Set
    End Property
    Public Property Autho2DateTime() As Object
        Get
            Autho2DateTime = mvarAutho2DateTime
        End Get
        Set(ByVal Value As Object)
            mvarAutho2DateTime = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    ''' <summary>
    ''' Needs rsMain to have at least one row, which GetRecord checks before calling it. A null
    ''' numeric column becomes 0, a null Reason becomes "", and a null date column stays DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Dim oRow As DataRow
        Dim objExcptn As Exception
        Try
            With rsMain
                oRow = rsMain.Rows(0)
                Auto = IIf(IsDBNull(oRow("Auto")), 0, oRow("Auto"))
                Reason = IIf(IsDBNull(oRow("Reason")), "", oRow("Reason"))
                RequestOpr = IIf(IsDBNull(oRow("RequestOpr")), 0, oRow("RequestOpr"))
                ValidUpto = IIf(IsDBNull(oRow("ValidUpto")), System.DBNull.Value, oRow("ValidUpto"))
                Autho1 = IIf(IsDBNull(oRow("Autho1")), 0, oRow("Autho1"))
                Autho2 = IIf(IsDBNull(oRow("Autho2")), 0, oRow("Autho2"))
                Autho1DateTime = IIf(IsDBNull(oRow("Autho1DateTime")), System.DBNull.Value, oRow("Autho1DateTime"))
                Autho2DateTime = IIf(IsDBNull(oRow("Autho2DateTime")), System.DBNull.Value, oRow("Autho2DateTime"))
                Status = IIf(IsDBNull(oRow("Status")), 0, oRow("Status"))
                EntryNode = IIf(IsDBNull(oRow("EntryNode")), 0, oRow("EntryNode"))
            End With
        Catch objExcptn
            Throw LANVOVEXError(objExcptn, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Numbers and Reason are written back as they are, so a column that was null on load and read
    ''' as 0 is saved as 0 rather than null.
    ''' </summary>
    Private Sub FillRs()
        Dim objExcptn As Exception
        Try
            With rsMain
                .Rows(0)("Auto") = Auto
                .Rows(0)("Reason") = Reason
                .Rows(0)("RequestOpr") = RequestOpr
                ' A date field is stored only when IsDate accepts it. For example, ValidUpto left
                ' as DBNull or set to "" is saved as DBNull, while a Date value is saved
                ' unchanged.
                .Rows(0)("ValidUpto") = IIf(IsDate(ValidUpto), ValidUpto, System.DBNull.Value)
                .Rows(0)("Autho1") = Autho1
                .Rows(0)("Autho2") = Autho2
                .Rows(0)("Autho1DateTime") = IIf(IsDate(Autho1DateTime), Autho1DateTime, System.DBNull.Value)
                .Rows(0)("Autho2DateTime") = IIf(IsDate(Autho2DateTime), Autho2DateTime, System.DBNull.Value)
                .Rows(0)("Status") = Status
                .Rows(0)("EntryNode") = EntryNode
            End With
        Catch objExcptn
            Throw LANVOVEXError(objExcptn, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns a row. On an empty table it returns False, but
    ''' rsMain still keeps that empty table.
    ''' </summary>
    Public Function GetRecord(ByRef Auto As Integer) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dPhotoSignUploadReq
        Dim objExcptn As Exception
        Try
            objData = New Solroza.Banking.CBS.CBSData.dPhotoSignUploadReq
            rsMain = objData.GetRecord(Auto, "")
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
                Exit Function
            End If
            objData = Nothing
        Catch objExcptn
            Throw LANVOVEXError(objExcptn, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim blnSuccess As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dPhotoSignUploadReq
        Dim oRow As DataRow
        Dim objExcptn As Exception
        Try
            objData = New Solroza.Banking.CBS.CBSData.dPhotoSignUploadReq()
            ' In Insert mode, or when nothing has been loaded yet, GetRecord(0) supplies the table
            ' and a blank row is appended. When that table came back empty, the new row is
            ' Rows(0), the row FillRs fills. In any other case FillRs overwrites the row loaded
            ' earlier.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                Me.GetRecord(0)
                oRow = rsMain.NewRow()
                rsMain.Rows.Add(oRow)
            End If
            Call FillRs()
            ' The data layer's success flag is passed back to the caller unchanged.
            blnSuccess = objData.InsertUpdateRecord(rsMain)
            If blnSuccess Then

            End If
            InsertUpdateRecord = blnSuccess
        Catch objExcptn
            Throw LANVOVEXError(objExcptn, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
