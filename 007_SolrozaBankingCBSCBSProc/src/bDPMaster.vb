' Holds one record of DPMaster fields as properties and moves it to and from a DataTable supplied
' by dDPMaster. GetRecord loads the table for an ID and copies row 0 into the properties.
' InsertUpdateRecord writes the properties into row 0, saves the table through dDPMaster and then
' copies row 0 back into the properties. FillRs never writes DBNull: zero and empty values are
' stored as 0 and "". GetList and GetLastNo pass straight through to dDPMaster without touching
' rsMain.
#Region "Imports"

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

#End Region

Public Class bDPMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch block of this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bDPMaster"


    Private mvarDPType As Integer
    Private mvarDPID As String
    Private mvarDPName As String
    Private mvarLocation As Integer
    Private mvarStatus As Integer
    Private mvarAdd1 As String
    Private mvarAdd2 As String
    Private mvarAdd3 As String
    Private mvarPin As String

    ''' <summary>
    ''' Table last returned by dDPMaster.GetRecord. FillProperties and FillRs both read or write
    ''' only its row 0.
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' Used to form a DP Deposit 
    ''' </summary>
    Public Property DPType() As Integer
        Get
            DPType = mvarDPType
        End Get
        Set(ByVal Value As Integer)
            mvarDPType = Value
        End Set
    End Property

    ''' <summary>
    ''' Primary Key in the DPMaster Table.
    ''' </summary>
    Public Property DPID() As String
        Get
            DPID = mvarDPID
        End Get
        Set(ByVal Value As String)
            mvarDPID = Value
        End Set
    End Property

    ''' <summary>
    ''' Name attached to the DP.
    ''' </summary>
    Public Property DPName() As String
        Get
            DPName = mvarDPName
        End Get
        Set(ByVal Value As String)
            mvarDPName = Value
        End Set
    End Property

    Public Property Location() As Integer
        Get
            Location = mvarLocation
        End Get
        Set(ByVal Value As Integer)
            mvarLocation = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal Value As String)
            mvarAdd1 = Value
        End Set
    End Property

    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal Value As String)
            mvarAdd2 = Value
        End Set
    End Property

    Public Property Add3() As String
        Get
            Add3 = mvarAdd3
        End Get
        Set(ByVal Value As String)
            mvarAdd3 = Value
        End Set
    End Property

    Public Property Pin() As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal Value As String)
            mvarPin = Value
        End Set
    End Property


    Private Sub FillProperties()
        Try

            With rsMain
                ' Integer columns fall back to 0 and text columns to "" when null. IIf returns
                ' Object, which is converted implicitly to each property's type.
                DPType = IIf(IsDBNull(.Rows(0).Item("DPType")), 0, .Rows(0).Item("DPType"))
                DPID = IIf(IsDBNull(.Rows(0).Item("DPID")), "", .Rows(0).Item("DPID"))
                DPName = IIf(IsDBNull(.Rows(0).Item("DPName")), "", .Rows(0).Item("DPName"))
                Location = IIf(IsDBNull(.Rows(0).Item("Location")), 0, .Rows(0).Item("Location"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Add1 = IIf(IsDBNull(.Rows(0).Item("Add1")), "", .Rows(0).Item("Add1"))
                Add2 = IIf(IsDBNull(.Rows(0).Item("Add2")), "", .Rows(0).Item("Add2"))
                Add3 = IIf(IsDBNull(.Rows(0).Item("Add3")), "", .Rows(0).Item("Add3"))
                Pin = IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    Private Sub FillRs()
        Try

            With rsMain
                ' IIf(DPType = 0, 0, DPType) yields the same value in both branches, so each
                ' column receives the property as held. Columns that were null and loaded as 0 or
                ' "" are therefore saved as 0 or "".
                .Rows(0).Item("DPType") = IIf(DPType = 0, 0, DPType)
                .Rows(0).Item("DPID") = IIf(DPID = "", "", DPID)
                .Rows(0).Item("DPName") = IIf(DPName = "", "", DPName)
                .Rows(0).Item("Location") = IIf(Location = 0, 0, Location)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
                .Rows(0).Item("Add1") = IIf(Add1 = "", "", Add1)
                .Rows(0).Item("Add2") = IIf(Add2 = "", "", Add2)
                .Rows(0).Item("Add3") = IIf(Add3 = "", "", Add3)
                .Rows(0).Item("Pin") = IIf(Pin = "", "", Pin)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' mDpType defaults to 0 and is passed unchanged to dDPMaster.GetList, and the table that call
    ''' returns goes back to the caller.
    ''' </summary>
    Public Function GetList(Optional ByVal mDpType As Short = 0) As DataTable
        Dim lData As dDPMaster
        Dim r_rsTemp As New DataTable

        Try

            lData = New dDPMaster()

            r_rsTemp = lData.GetList(mDpType)

            Return r_rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' Return has already taken the table reference before Finally runs, so clearing the
            ' local does not affect the caller's result.
            r_rsTemp = Nothing
            lData = Nothing
        End Try
    End Function


    Public Function GetRecord(ByVal pDPID As String, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim lData As dDPMaster

        Try

            lData = New dDPMaster()

            lData = New dDPMaster()
            rsMain = lData.GetRecord(pDPID, Nothing)
            ' A Nothing table and an empty one both end without a Return. The function then gives
            ' False, and the properties keep their previous values.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    Return True
                End If
            End If
            lData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lData As New dDPMaster()
        Dim bResult As Boolean

        Try

            lData = New dDPMaster()

            ' rsMain is created only in insert mode. In update mode it must already hold row 0
            ' from an earlier GetRecord.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing = True Then rsMain = New DataTable
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert = True Then
                ' GetRecord(0) passes 0 converted to the string "0" as pDPID and replaces rsMain
                ' with the data layer's table for that key. If that table has a row, the
                ' properties are refilled from it.
                GetRecord(0)
                Dim r_rsTemp As DataRow = rsMain.NewRow()
                ' The new blank row is appended with Rows.Add. FillRs then fills row 0, which is
                ' this new row when GetRecord(0) left the table empty.
                rsMain.Rows.Add(r_rsTemp)
            End If

            FillRs()

            ' The whole table is handed to the data layer, and its Boolean result is what this
            ' method returns.
            bResult = lData.InsertUpdateRecord(rsMain)

            ' Copies row 0 back into the properties after the save, so they show whatever row 0
            ' holds once dDPMaster.InsertUpdateRecord returns.
            FillProperties()
            lData = Nothing

            Return bResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Returns the value the data layer gives for this agent ID; any error is passed on through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetLastNo(ByVal pDPID As String) As Integer
        Dim lData As dDPMaster

        Try

            lData = New dDPMaster()
            ' pDPID goes to the data layer unchanged, and no rsMain state is read or changed.
            GetLastNo = lData.GetLastNo(pDPID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastNo", gModuleName)
        End Try
    End Function
End Class
