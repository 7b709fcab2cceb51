' Loads, saves and deletes guardian records for an account through a dGuardian data object,
' holding one record's columns in five properties. GetRecord fetches a table into rsMain and
' copies its first row into the properties through FillProperties. InsertUpdateRecord writes the
' properties back into that first row with FillRs, hands the table to dGuardian, then reloads the
' properties from it. Because rsMain is shared between these calls, an update needs an earlier
' GetRecord to have left a row in it. GetList and RemoveContents go straight to dGuardian, keyed
' by account number and an optional serial number.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Public Class bGuardian
    Inherits BusinessCommon
    Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bGuardian"


    ''' <summary>
    ''' Filled from the Auto column by FillProperties; FillRs never writes it back, so saving leaves
    ''' that column to the data layer.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarName As String
    Private mvarDepositNumber As Short

    ''' <summary>
    ''' Row 0 of this table is the current record; each GetRecord call replaces it and
    ''' InsertUpdateRecord reuses it.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(value As Short)
            mvarDepositNumber = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(value As String)
            mvarName = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0 or an empty string; an empty table
    ''' makes .Rows(0) throw, and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0).Item("depositnumber")), 0, .Rows(0).Item("depositnumber"))
                Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()


        Try
            With rsMain
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("Acno") = Acno
                .Rows(0).Item("depositnumber") = DepositNumber
                ' An empty Name is stored as DBNull, which FillProperties reads back as an empty
                ' string, so the value stays empty on a round trip.
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True and fills the properties only when at least one row comes back; with no rows
    ''' the result stays False and the properties keep their old values. The dt argument is not
    ''' passed on.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim adoData As New dGuardian 'UPGRADE_NOTE: Object adoData may not be destroyed until it is garbage collected.


        Try

            adoData = New dGuardian
            rsMain = adoData.GetRecord(pBranchCode, RecordNumber, "", Nothing)

            If rsMain.Rows.Count <> 0 Then

                FillProperties()
                GetRecord = True
                Exit Function

            End If

            'UPGRADE_NOTE: Object adoData may not be destroyed until it is garbage collected.
            adoData = Nothing
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim adoData As New dGuardian 'UPGRADE_NOTE: Object adoData may not be destroyed until it is garbage collected.
        Dim ret As Boolean

        Try
            adoData = New dGuardian

            If rsMain Is Nothing Then rsMain = New DataTable

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then

                ' For an insert, rsMain is first reloaded from the data layer with record number
                ' 0, and a blank row is then appended to it.
                Call GetRecord(mvarBranchCode, 0)

                rsMain.Rows.Add(rsMain.NewRow())
            End If

            FillRs()
            ret = adoData.InsertUpdateRecord(rsMain)
            ' Refreshing from row 0 after the save lets any values the data layer changed in that
            ' row show through the properties.
            FillProperties()


            'UPGRADE_NOTE: Object adoData may not be destroyed until it is garbage collected.
            adoData = Nothing
            If ret Then
            End If
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' An omitted SerialNumber becomes 0, and a given one is converted to Short. An empty result
    ''' comes back as Nothing rather than as an empty table, so callers must test for Nothing.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Double, Optional ByRef SerialNumber As Object = Nothing) As DataTable
        Dim i As Short
        Dim adoData As New dGuardian 'UPGRADE_NOTE: Object adoData may not be destroyed until it is garbage collected.
        Dim rsTmp As New DataTable

        Try

            adoData = New dGuardian

            If IsNothing(SerialNumber) Then
                i = 0
            Else
                i = SerialNumber
            End If
            rsTmp = adoData.GetList(pAcNo, i)

            If rsTmp.Rows.Count <> 0 Then

                GetList = rsTmp

            Else

                GetList = Nothing

            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Handles SerialNumber the same way as GetList and returns whatever dGuardian.RemoveContents
    ''' reports.
    ''' </summary>
    Public Function RemoveContents(ByVal AcnoID As Double, Optional ByRef SerialNumber As Object = Nothing) As Boolean

        Dim i As Short
        Dim adoData As New dGuardian 'UPGRADE_NOTE: Object adoData may not be destroyed until it is garbage collected.

        Try

            adoData = New dGuardian
            If IsNothing(SerialNumber) Then
                i = 0
            Else
                i = SerialNumber
            End If
            RemoveContents = adoData.RemoveContents(AcnoID, i)

            'UPGRADE_NOTE: Object adoData may not be destroyed until it is garbage collected.
            adoData = Nothing
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try

    End Function
End Class
