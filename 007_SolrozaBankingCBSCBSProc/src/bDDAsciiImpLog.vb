' Keeps one import-log record in memory as properties: bank and branch codes, import date, file
' name, total, processed and unprocessed record counts, and operator. It moves that record to and
' from a one-row DataTable obtained from the dDDAsciiImpLog data class. GetRecord loads rsMain by
' key and copies row 0 into the properties through FillProperties. InsertUpdateRecord copies the
' properties back into row 0 through FillRs and hands the table to the data class to save. rsMain
' is the state shared by these calls, so an update must follow a successful GetRecord on the same
' instance, while an insert builds its own row first.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


Public Class bDDAsciiImpLog
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon


    ''' <summary>
    ''' Module name passed with the function name to LANVOVEXError, so wrapped exceptions show where
    ''' they arose.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDDAsciiImpLog"


    'Public properties
    Private mvarConstituentBankCode As Integer
    Private mvarConstituentBranchCode As Integer
    Private mvarBranchCode As Integer
    Private mvarImportDate As Date
    Private mvarImportFileName As String
    Private mvarTotalRecords As Integer
    Private mvarProcessedRecords As Integer
    Private mvarUnprocessedRecords As Integer
    Private mvarImportOperator As Integer
    ''' <summary>
    ''' Backing field for Auto_Renamed; neither FillProperties nor FillRs reads or writes it, so it
    ''' changes only when a caller sets the property.
    ''' </summary>
    Private mvarAuto As Integer

    ''' <summary>
    ''' Working table whose row 0 is the record being read or written; each GetRecord call replaces
    ''' it, and FillProperties, FillRs and InsertUpdateRecord all share it.
    ''' </summary>
    Private rsMain As DataTable = New DataTable


    Public Property Auto_Renamed() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property ConstituentBankCode() As Integer
        Get
            Return mvarConstituentBankCode
        End Get
        Set(ByVal value As Integer)
            mvarConstituentBankCode = value
        End Set
    End Property

    Public Property ConstituentBranchCode() As Integer
        Get
            Return mvarConstituentBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarConstituentBranchCode = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so it takes and returns Object; the setter converts into the Date
    ''' field, so assigning Nothing stores Date's default value rather than a null.
    ''' </summary>
    Public Property ImportDate()
        Get
            Return mvarImportDate
        End Get
        Set(ByVal value)
            mvarImportDate = value
        End Set
    End Property

    Public Property ImportFileName() As String
        Get
            Return mvarImportFileName
        End Get
        Set(ByVal value As String)
            mvarImportFileName = value
        End Set
    End Property

    Public Property TotalRecords() As Integer
        Get
            Return mvarTotalRecords
        End Get
        Set(ByVal value As Integer)
            mvarTotalRecords = value
        End Set
    End Property

    Public Property ProcessedRecords() As Integer
        Get
            Return mvarProcessedRecords
        End Get
        Set(ByVal value As Integer)
            mvarProcessedRecords = value
        End Set
    End Property

    Public Property UnProcessedRecords() As Integer
        Get
            Return mvarUnprocessedRecords
        End Get
        Set(ByVal value As Integer)
            mvarUnprocessedRecords = value
        End Set
    End Property

    Public Property ImportOperator() As Integer
        Get
            Return mvarImportOperator
        End Get
        Set(ByVal value As Integer)
            mvarImportOperator = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning each DBNull into 0 or an empty string;
    ''' it needs at least one row and throws, wrapped, if rsMain is empty or a column is missing.
    ''' </summary>
    Private Sub FillProperties()
        Dim lstrFuncName As String = "FillProperties"
        Try
            With rsMain
                ConstituentBankCode = IIf(IsDBNull(.Rows(0)("ConstituentBankCode")), 0, .Rows(0)("ConstituentBankCode"))
                ConstituentBranchCode = IIf(IsDBNull(.Rows(0)("ConstituentBranchCode")), 0, .Rows(0)("ConstituentBranchCode"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                ' A null date becomes Nothing, which the Date field holds as its default value,
                ' and FillRs later writes that value back instead of DBNull.
                ImportDate = IIf(IsDBNull(.Rows(0)("ImportDate")), Nothing, .Rows(0)("ImportDate"))
                ImportFileName = IIf(IsDBNull(.Rows(0)("ImportFileName")), "", .Rows(0)("ImportFileName"))
                TotalRecords = IIf(IsDBNull(.Rows(0)("TotalRecords")), 0, .Rows(0)("TotalRecords"))
                ProcessedRecords = IIf(IsDBNull(.Rows(0)("ProcessedRecords")), 0, .Rows(0)("ProcessedRecords"))
                UnProcessedRecords = IIf(IsDBNull(.Rows(0)("UnProcessedRecords")), 0, .Rows(0)("UnProcessedRecords"))
                ImportOperator = IIf(IsDBNull(.Rows(0)("ImportOperator")), 0, .Rows(0)("ImportOperator"))
            End With
        Catch ex As Exception

            Throw LANVOVEXError(ex, lstrFuncName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes each property into row 0, storing 0 or an empty string as
    ''' DBNull so a value that was null on read stays null on save; for example TotalRecords 25 is
    ''' saved as 25 but 0 is saved as null, so a real count of zero reads back the same as a missing
    ''' one.
    ''' </summary>
    Private Sub FillRs()

        Dim lstrFuncName As String = "FillRs"
        Try
            With rsMain
                .Rows(0)("ConstituentBankCode") = IIf(ConstituentBankCode = 0, System.DBNull.Value, ConstituentBankCode)
                .Rows(0)("ConstituentBranchCode") = IIf(ConstituentBranchCode = 0, System.DBNull.Value, ConstituentBranchCode)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0)("ImportDate") = ImportDate
                .Rows(0)("ImportFileName") = IIf(ImportFileName = "", System.DBNull.Value, ImportFileName)
                .Rows(0)("TotalRecords") = IIf(TotalRecords = 0, System.DBNull.Value, TotalRecords)
                .Rows(0)("ProcessedRecords") = IIf(ProcessedRecords = 0, System.DBNull.Value, ProcessedRecords)
                .Rows(0)("UnProcessedRecords") = IIf(UnProcessedRecords = 0, System.DBNull.Value, UnProcessedRecords)
                .Rows(0)("ImportOperator") = IIf(ImportOperator = 0, System.DBNull.Value, ImportOperator)

            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, lstrFuncName, g_modName)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Loads the record with the given key into rsMain and the properties and returns True when a
    ''' row came back; otherwise it returns False, the properties keep their earlier values and
    ''' rsMain holds the empty result. The optional dt is passed through to the data class
    ''' unchanged.
    ''' </summary>
    Public Function GetRecord(ByRef Auto_Renamed As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean


        Dim lFuncName As String = "GetRecord"
        Dim objData As New dDDAsciiImpLog
        Try
            objData = New dDDAsciiImpLog
            '---------------------------
            rsMain = objData.GetRecord(Auto_Renamed, "", dt)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If

            objData = Nothing


        Catch ex As Exception

            Throw LANVOVEXError(ex, lFuncName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through the data class and returns its result. For an insert it first
    ''' reloads rsMain with key 0 to get a table from the data class, then appends a blank row so
    ''' FillRs has a row 0 to fill; in any other mode rsMain must already hold the row from an
    ''' earlier GetRecord, or FillRs throws.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objData As New dDDAsciiImpLog
        Dim lFuncName As String = "InsertUpdateRecord"

        Try
            objData = New dDDAsciiImpLog

            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                Dim mrow As DataRow
                mrow = rsMain.NewRow()
                rsMain.Rows.Add(mrow)
            End If

            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            '---------------------------
            objData = Nothing
            If InsertUpdateRecord Then

            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, lFuncName, g_modName)

        End Try
    End Function
End Class
