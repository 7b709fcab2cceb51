' Loads and saves export parameters for day-end reports: a description plus export,
' export-frequency and send-email settings, keyed by an integer code. GetRecord fetches a table
' through dDayEndRptExportPara into rsMain and copies row 0 into the properties.
' InsertUpdateRecord prepares rsMain, writes the properties back into row 0 with FillRs and hands
' the whole table to the data layer. Both conversion routines work only on row 0, so rsMain must
' hold the record before an update. Blank or zero values are stored as DBNull and read back as
' blank or zero, so both forms end up as the same property value.
Imports System.Math
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bDayEndRptExportPara
    Inherits BusinessCommon

    '*****************************************
    'Name               :DayEndRptExportPara.bas
    'Description        :Modules for execution of day end programmes
    '*****************************************

    Private mvarCode As Integer
    Private mvarDescr As String
    Private mvarExport As Short
    Private mvarExportFreq As Short
    Private mvarSendEmail As Short
    Public ErrorStr As String

    Private rsMain As DataTable
    ''' <summary>
    ''' Holds the row added for an insert; this is the row FillRs fills only while rsMain had no
    ''' rows before the add.
    ''' </summary>
    Private dr As DataRow
    Private Const g_modName As String = "bDayEndRptExportPara"

    '-----------------------------------------------
    'Properties
    '-----------------------------------------------
    '---------------------------------------------------------

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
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

    Public Property Export() As Short
        Get
            Export = mvarExport
        End Get
        Set(ByVal Value As Short)
            mvarExport = Value
        End Set
    End Property
    Public Property ExportFreq() As Short
        Get
            ExportFreq = mvarExportFreq
        End Get
        Set(ByVal Value As Short)
            mvarExportFreq = Value
        End Set
    End Property
    Public Property SendEmail() As Short
        Get
            SendEmail = mvarSendEmail
        End Get
        Set(ByVal Value As Short)
            mvarSendEmail = Value
        End Set
    End Property

    Private Sub FillProperties()
        '----------------------------------------------
        'This function will fill up properties from the
        'database.
        '----------------------------------------------
        Dim dtTemp As DataTable

        dtTemp = rsMain
        With dtTemp
            ' Code has no DBNull check, so a row with a null Code fails the conversion, and the
            ' error surfaces through GetRecord's handler.
            Code = .Rows(0).Item("Code")
            Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
            Export = IIf(IsDBNull(.Rows(0).Item("Export")), 0, .Rows(0).Item("Export"))
            ExportFreq = IIf(IsDBNull(.Rows(0).Item("ExportFreq")), 0, .Rows(0).Item("ExportFreq"))
            SendEmail = IIf(IsDBNull(.Rows(0).Item("SendEmail")), 0, .Rows(0).Item("SendEmail"))
        End With
    End Sub

    '------------------------------------
    'Private routine to fill m/m fields.
    '------------------------------------
    Private Sub FillRs()

        Dim dtTemp As DataTable
        dtTemp = rsMain
        With dtTemp
            .Rows(0).Item("Code") = Code
            ' Descr is trimmed before the check, so Descr must be set to a string before saving,
            ' and a value made only of spaces is stored as DBNull.
            .Rows(0).Item("Descr") = IIf(Descr.Trim = "", System.DBNull.Value, Descr) '****
            ' Zero becomes DBNull: for example, Export = 0 is saved as null, and FillProperties
            ' later turns it back into 0.
            .Rows(0).Item("Export") = IIf(Export = 0, System.DBNull.Value, Export)
            .Rows(0).Item("ExportFreq") = IIf(ExportFreq = 0, System.DBNull.Value, ExportFreq)
            .Rows(0).Item("SendEmail") = IIf(SendEmail = 0, System.DBNull.Value, SendEmail)
        End With
    End Sub

    '--------------------------------------------------
    'Retrieves record in properties for the Code
    'specified
    '--------------------------------------------------
    Public Function GetRecord(ByVal pCode As Integer) As Boolean

        Try
            Dim obj As New dDayEndRptExportPara
            rsMain = obj.GetRecord(pCode)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                ' There is no else branch, so on a miss the function returns its default False and
                ' the properties keep whatever values they held before.
                GetRecord = True
            End If
            obj = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    '-------------------------------------
    'Synopsis               : 'Insert new record / Update current record depending
    '                         'on the mode set
    '-------------------------------------
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        '---------------------------------------------------------
        Dim objDayEndRptExportPara As dDayEndRptExportPara
        '---------------------------------------------------------
        Try
            objDayEndRptExportPara = New dDayEndRptExportPara

            ' In update mode an already loaded rsMain is kept, so FillRs overwrites the fetched
            ' row 0 that is then saved; insert always reloads to get a new table from the data
            ' layer.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The lookup for code 0 supplies rsMain's columns; if it found a row,
                ' FillProperties would replace the caller's property values before FillRs copies
                ' them.
                GetRecord(0)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The Boolean result comes straight from the data layer's save of the whole table.
            Return objDayEndRptExportPara.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally

            objDayEndRptExportPara = Nothing
        End Try

    End Function

    Public Function GetList() As DataTable
        'Returns all the export parameter records in DataTable
        'This function can be later enhanced to return all the fields
        'and that is the reason this function is written inside the
        'BO layer, and in future it will be necessary to add code
        'to change the records from DAO to BO
        Try
            Dim obj As New dDayEndRptExportPara
            GetList = obj.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

End Class
