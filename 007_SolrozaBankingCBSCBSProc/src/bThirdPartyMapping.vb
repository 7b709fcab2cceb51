''' <summary>
''' Holds one third-party mapping record (Auto, Acno, PartyName, Status) in properties and moves it
''' to and from the DataTable rsMain, which is read and saved through CBSData.dThirdPartyMapping.
''' GetRecord loads rsMain and copies its first row into the properties through FillProperties.
''' InsertUpdateRecord copies the properties back with FillRs, saves the table, then reads the row
''' again. Because rsMain is shared between these calls, an update relies on an earlier GetRecord
''' having loaded a row. Every failure is rethrown through LANVOVEXError, tagged with the method
''' name and gModuleName.
''' </summary>
Public Class bThirdPartyMapping
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bThirdPartyMapping"
    Private mvarAuto As Integer
    Private mvarAcno As Double
    Private mvarPartyName As String
    Private mvarStatus As Integer
    ' Properties
    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property
    Public Property PartyName() As String
        Get
            Return mvarPartyName
        End Get
        Set(ByVal value As String)
            mvarPartyName = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property
    ' Methods

    Private rsMain As DataTable

    Private Sub FillProperties()
        Try
            With rsMain
                ' Only the first row is read; when rsMain is Nothing or empty the error is
                ' rethrown through LANVOVEXError. Null columns become 0, or an empty string for
                ' PartyName.
                Auto = IIf(IsDBNull(.Rows(0)("Auto")) = True, 0, .Rows(0)("Auto"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")) = True, 0, .Rows(0)("Acno"))
                PartyName = IIf(IsDBNull(.Rows(0)("PartyName")) = True, "", .Rows(0)("PartyName"))
                Status = IIf(IsDBNull(.Rows(0)("Status")) = True, 0, .Rows(0)("Status"))
            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            With rsMain
                ' Writes to the first row only; each IIf gives back the same value either way, so
                ' every property is stored unchanged. A table with no rows raises an error here,
                ' which is then rethrown.
                .Rows(0)("Auto") = IIf(Auto = 0, 0, Auto)
                .Rows(0)("Acno") = IIf(Acno = 0, 0, Acno)
                .Rows(0)("PartyName") = IIf(PartyName = "", "", PartyName)
                .Rows(0)("Status") = IIf(Status = 0, 0, Status)
            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the data layer's table directly and leaves rsMain and the properties untouched;
    ''' clearing rsTmp in Finally does not affect the table already returned.
    ''' </summary>
    Public Function GetList(ByVal AcNo As Double) As DataTable
        Dim rsTmp As New DataTable
        Dim DB As CBSData.dThirdPartyMapping
        Try
            DB = New CBSData.dThirdPartyMapping
            rsTmp = DB.GetList(AcNo)
            Return rsTmp
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        Finally
            rsTmp = Nothing
            DB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The dt argument is never used, since Nothing is passed to the data layer; on False the
    ''' properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim DB As CBSData.dThirdPartyMapping
        Try
            DB = New CBSData.dThirdPartyMapping
            rsMain = DB.GetRecord(pAuto, Nothing)
            GetRecord = False
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            DB = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is only read here; in update mode rsMain must already hold the row loaded by
    ''' GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim DB As New CBSData.dThirdPartyMapping
        Try
            DB = New CBSData.dThirdPartyMapping
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with the table returned for key 0, so the new row takes that
                ' table's columns; FillRs fills this new row only when that table came back with
                ' no rows.
                GetRecord(pAuto:=0)
                Dim dr As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            InsertUpdateRecord = DB.InsertUpdateRecord(rsMain)
            ' Reads the first row again after saving, so values the data layer wrote into it show
            ' through the properties.
            FillProperties()
            DB = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function AutoNo() As Integer
        Dim DB As New CBSData.dThirdPartyMapping
        Try
            ' Returns the data layer's number without storing it in Auto.
            AutoNo = DB.GetAutoNo
        Catch exp As Exception
            Throw LANVOVEXError(exp, "AutoNo", gModuleName)
        Finally
            DB = Nothing
        End Try
    End Function
End Class
