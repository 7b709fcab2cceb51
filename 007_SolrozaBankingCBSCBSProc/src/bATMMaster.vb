' Holds one ATM master record as properties and moves it between those properties and row 0 of a
' DataTable obtained from dATMMaster. GetRecord loads the table by ATM ID and copies row 0 into
' the properties. InsertUpdateRecord copies the properties back into row 0, hands the table to the
' data layer to save, then reloads the properties from it. rsMain is the state shared by these
' calls, so an update works on the table left by the last GetRecord, while an insert builds its
' own. Listing by city code goes straight to the data layer.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums


Public Class bATMMaster

    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bATMMaster"

#Region "Class Properties"
    Private mvarATMID As String
    Private mvarName As String
    Private mvarAddress1 As String
    Private mvarAddress2 As String
    Private mvarAddress3 As String
    Private mvarCity As String
    Private mvarState As String
    Private mvarPin As String
    ''' <summary>
    ''' A CityCode of 0 means no value: it is saved as NULL and a NULL column reads back as 0.
    ''' </summary>
    Private mvarCityCode As Integer

#End Region

#Region "Class Property procedures"

    Public Property ATMID() As String
        Get
            ATMID = mvarATMID
        End Get
        Set(ByVal Value As String)
            mvarATMID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Address1 = mvarAddress1
        End Get
        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Address2 = mvarAddress2
        End Get
        Set(ByVal Value As String)
            mvarAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Address3 = mvarAddress3
        End Get
        Set(ByVal Value As String)
            mvarAddress3 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property

    Public Property State() As String
        Get
            State = mvarState
        End Get
        Set(ByVal Value As String)
            mvarState = Value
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

    Public Property CityCode() As Integer
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Integer)
            mvarCityCode = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Table from the last GetRecord or insert. FillProperties and FillRs only ever touch Rows(0),
    ''' so both need it to hold at least one row.
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' Maps NULL columns to "" for text and 0 for CityCode, so callers never see DBNull in the
    ''' properties.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ATMID = IIf(IsDBNull(.Rows(0)("ATMID")) = True, "", .Rows(0)("ATMID"))
                Name = IIf(IsDBNull(.Rows(0)("Name")) = True, "", .Rows(0)("Name"))
                Address1 = IIf(IsDBNull(.Rows(0)("Address1")) = True, "", .Rows(0)("Address1"))
                Address2 = IIf(IsDBNull(.Rows(0)("Address2")) = True, "", .Rows(0)("Address2"))
                Address3 = IIf(IsDBNull(.Rows(0)("Address3")) = True, "", .Rows(0)("Address3"))
                City = IIf(IsDBNull(.Rows(0)("City")) = True, "", .Rows(0)("City"))
                State = IIf(IsDBNull(.Rows(0)("State")) = True, "", .Rows(0)("State"))
                Pin = IIf(IsDBNull(.Rows(0)("Pin")) = True, "", .Rows(0)("Pin"))
                CityCode = IIf(IsDBNull(.Rows(0)("CityCode")) = True, 0, .Rows(0)("CityCode"))

            End With
        Catch ex As Exception
            ' Any failure, including a missing row 0, is rethrown through LANVOVEXError tagged
            ' with the method name and gModuleName.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Reverse of FillProperties: "" and 0 become NULL, so NULLs survive a round trip, e.g. an
    ''' Address3 of "" is saved as NULL and read back as "".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("ATMID") = IIf(ATMID = "", DBNull.Value, ATMID)
                .Rows(0)("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0)("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
                .Rows(0)("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
                .Rows(0)("Address3") = IIf(Address3 = "", DBNull.Value, Address3)
                .Rows(0)("City") = IIf(City = "", DBNull.Value, City)
                .Rows(0)("State") = IIf(State = "", DBNull.Value, State)
                .Rows(0)("Pin") = IIf(Pin = "", DBNull.Value, Pin)
                .Rows(0)("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back a table with at least one row. On False the
    ''' properties keep their earlier values, though rsMain is still replaced by whatever came back.
    ''' </summary>
    Public Function GetRecord(ByVal ATMID As String) As Boolean
        Try
            Dim clsDs As New dATMMaster
            rsMain = clsDs.GetRecord(ATMID)
            GetRecord = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            clsDs = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim clsDs As New dATMMaster
            ' Insert, or nothing loaded yet, starts from a fresh table; otherwise update mode
            ' edits row 0 of the table loaded by GetRecord, so GetRecord must come first.
            If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
            End If
            ' On insert, rsMain is replaced by the table dATMMaster returns for ATM ID "0", and a
            ' new row is then appended to hold the values.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then GetRecord("0")
            Dim rsRow As DataRow
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then  'if datarowstate is added
                'Assign Values to Columns
                rsRow = rsMain.NewRow
                rsMain.Rows.Add(rsRow)
            End If
            FillRs()

            ' The result is whatever the data layer reports; afterwards the properties are
            ' reloaded from row 0, so blanked values come back as "" and 0.
            InsertUpdateRecord = clsDs.InsertUpdateRecord(rsMain)
            'Similarly  Assign back the values in variables
            Call FillProperties()
            clsDs = Nothing
            Return InsertUpdateRecord

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Pass-through to a new dATMMaster per call; the returned table is not kept in rsMain.
    ''' </summary>
    Public Function GetListByCityCode(ByVal intCitycode As Integer) As DataTable
        Dim clsDS As dATMMaster
        Try
            clsDS = New dATMMaster
            GetListByCityCode = clsDS.GetListByCityCode(intCitycode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCityCode", gModuleName)
        Finally
            clsDS = Nothing
        End Try
    End Function

End Class
