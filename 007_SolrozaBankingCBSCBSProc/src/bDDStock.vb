' Business object for one range of stock numbers held by a branch, with alpha codes and numbers
' for the start and end of the range and a year. GetRecord loads a row by branch code and starting
' number through dDDStock into rsMain and copies it into the properties. InsertUpdateRecord copies
' the properties back with FillRs and passes the table to the data layer. FillProperties and
' FillRs both work on Rows(0) only, so rsMain stands for a single record.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bDDStock
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDDStock"

    'local variable(s) to hold property value(s)
    Private mvarBranchCode As Integer 'local copy
    Private mvarBank As Integer 'local copy
    Private mvarStartingAlphaCode As String 'local copy
    Private mvarStartingnumber As Integer 'local copy
    Private mvarEndingAlphaCode As String 'local copy
    Private mvarEndingNumber As Integer 'local copy
    Private mvarYear As Short 'local copy
    ''' <summary>
    ''' Shared by GetRecord, FillRs and InsertUpdateRecord; the constructor starts it as an empty
    ''' table.
    ''' </summary>
    Private rsMain As DataTable



    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property


    Public Property Bank() As Integer
        Get
            Bank = mvarBank
        End Get
        Set(ByVal Value As Integer)
            mvarBank = Value
        End Set
    End Property


    Public Property StartingAlphaCode() As String
        Get
            ' Appending an empty string turns an unset value into "", which FillRs then stores as
            ' an empty string rather than null.
            StartingAlphaCode = mvarStartingAlphaCode & ""
        End Get
        Set(ByVal Value As String)
            mvarStartingAlphaCode = Value
        End Set
    End Property


    Public Property Startingnumber() As Integer
        Get
            Startingnumber = mvarStartingnumber
        End Get
        Set(ByVal Value As Integer)
            mvarStartingnumber = Value
        End Set
    End Property


    Public Property EndingAlphaCode() As String
        Get
            EndingAlphaCode = mvarEndingAlphaCode & ""
        End Get
        Set(ByVal Value As String)
            mvarEndingAlphaCode = Value
        End Set
    End Property


    Public Property EndingNumber() As Integer
        Get
            EndingNumber = mvarEndingNumber
        End Get
        Set(ByVal Value As Integer)
            mvarEndingNumber = Value
        End Set
    End Property


    Public Property Year_Renamed() As Short
        Get
            Year_Renamed = mvarYear
        End Get
        Set(ByVal Value As Short)
            mvarYear = Value
        End Set
    End Property

    Public Sub New()
        rsMain = New DataTable
    End Sub

    ''' <summary>
    ''' Needs at least one row; GetRecord checks the count first. Null columns become 0 or "" in the
    ''' properties.
    ''' </summary>
    Private Sub FillProperties()
        '*****************************************
        'This method will fill the local properties
        '*****************************************
        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Bank = IIf(IsDBNull(.Rows(0).Item("Bank")), 0, .Rows(0).Item("Bank"))
                StartingAlphaCode = IIf(IsDBNull(.Rows(0).Item("StartingAlphaCode")), "", .Rows(0).Item("StartingAlphaCode"))
                Startingnumber = IIf(IsDBNull(.Rows(0).Item("Startingnumber")), 0, .Rows(0).Item("Startingnumber"))
                EndingAlphaCode = IIf(IsDBNull(.Rows(0).Item("EndingAlphaCode")), "", .Rows(0).Item("EndingAlphaCode"))
                EndingNumber = IIf(IsDBNull(.Rows(0).Item("EndingNumber")), 0, .Rows(0).Item("EndingNumber"))
                Year_Renamed = IIf(IsDBNull(.Rows(0).Item("Year")), 0, .Rows(0).Item("Year"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Numbers equal to 0 are stored as null, so a property left at 0 clears its column. The alpha
    ''' codes are stored as strings, with "" kept as "" rather than null.
    ''' </summary>
    Private Sub FillRs()
        'This method fill the Rs(Dataset Row) with the Properties of the Class
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("Bank") = IIf(Bank = 0, System.DBNull.Value, Bank)
                .Rows(0).Item("StartingAlphaCode") = IIf(StartingAlphaCode = "", "", StartingAlphaCode)
                .Rows(0).Item("Startingnumber") = IIf(Startingnumber = 0, System.DBNull.Value, Startingnumber)
                .Rows(0).Item("EndingAlphaCode") = IIf(EndingAlphaCode = "", "", EndingAlphaCode)
                .Rows(0).Item("EndingNumber") = IIf(EndingNumber = 0, System.DBNull.Value, EndingNumber)
                .Rows(0).Item("Year") = IIf(Year_Renamed = 0, System.DBNull.Value, Year_Renamed)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Forwards dt to the data layer along with the branch and starting number. It returns False
    ''' when no row matches, and rsMain then holds the empty result.
    ''' </summary>
    Public Function GetRecord(ByRef BranchCode As Integer, ByRef StartNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        GetRecord = False
        Dim objData As New dDDStock
        Try
            objData = New dDDStock
            rsMain = objData.GetRecord(BranchCode, StartNo, "", dt)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objData = Nothing

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", g_modName)
        End Try


    End Function




    ''' <summary>
    ''' Update mode expects rsMain to hold a row from an earlier successful GetRecord, since FillRs
    ''' writes into Rows(0); otherwise FillRs raises and the error is wrapped by LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As New dDDStock
        Dim drow As DataRow
        Try
            objData = New dDDStock
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Looks up the current branch and starting number first. If a row exists,
                ' GetRecord also reloads the properties from it, replacing the values set by the
                ' caller, and no new row is added. Otherwise the new row becomes Rows(0).
                GetRecord(Me.BranchCode, Me.Startingnumber)
                drow = rsMain.NewRow()
                If rsMain.Rows.Count = 0 Then rsMain.Rows.Add(drow)
            End If

            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", g_modName)
        End Try

    End Function
End Class
