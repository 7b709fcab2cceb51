' Keeps one paid-instrument record in memory as properties and moves it to and from a one-row
' DataTable supplied by the dDDPaid data class. The record holds account, alpha code, instrument
' number, bank, remitting branch, amount and paid date. Each of the three lookups replaces rsMain
' with the data class's result and, when a row is found, copies row 0 into the properties through
' FillProperties; they differ only in the key. InsertUpdateRecord copies the properties back
' through FillRs and passes the table to the data class to save, so an update depends on a lookup
' having filled rsMain on the same instance.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


Public Class bDDPaid
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDDPaid"
    'Public properties
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarAlphaCode As String
    Private mvarInstrumentNumber As Integer
    ''' <summary>
    ''' FillProperties assigns the column value into this Short at run time, so a value outside the
    ''' Short range throws and is rethrown wrapped.
    ''' </summary>
    Private mvarBank As Short
    Private mvarRemitBranchCode As Integer
    Private mvarAmount As Decimal
    ''' <summary>
    ''' Held as Object so it can carry DBNull: a null paid date read by FillProperties stays DBNull
    ''' and FillRs writes it back as null.
    ''' </summary>
    Private mvarPaidDate As Object

    Private rsMain As DataTable = New DataTable

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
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

    Public Property AlphaCode() As String
        Get
            ' Appending an empty string turns a field left as Nothing into an empty string, so
            ' callers and FillRs never see Nothing.
            Return mvarAlphaCode & ""
        End Get
        Set(ByVal value As String)
            mvarAlphaCode = value
        End Set
    End Property

    Public Property InstrumentNumber() As Integer
        Get
            Return mvarInstrumentNumber
        End Get
        Set(ByVal value As Integer)
            mvarInstrumentNumber = value
        End Set
    End Property

    Public Property Bank() As Short
        Get
            Return mvarBank
        End Get
        Set(ByVal value As Short)
            mvarBank = value
        End Set
    End Property

    Public Property RemitBranchCode() As Integer
        Get
            Return mvarRemitBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarRemitBranchCode = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Return mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property PaidDate()
        Get
            Return mvarPaidDate
        End Get
        Set(ByVal value)
            mvarPaidDate = value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties with DBNull read as 0 or an empty string, except
    ''' PaidDate, which keeps DBNull; it throws, wrapped, if rsMain has no row.
    ''' </summary>
    Private Sub FillProperties()
        Dim lstrFuncName As String = "FillProperties"
        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                AlphaCode = IIf(IsDBNull(.Rows(0)("AlphaCode")), "", .Rows(0)("AlphaCode"))
                InstrumentNumber = IIf(IsDBNull(.Rows(0)("InstrumentNumber")), 0, .Rows(0)("InstrumentNumber"))
                Bank = IIf(IsDBNull(.Rows(0)("Bank")), 0, .Rows(0)("Bank"))
                RemitBranchCode = IIf(IsDBNull(.Rows(0)("RemitBranchCode")), 0, .Rows(0)("RemitBranchCode"))
                Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
                PaidDate = IIf(IsDBNull(.Rows(0)("PaidDate")), System.DBNull.Value, .Rows(0)("PaidDate"))
            End With
        Catch ex As Exception

            Throw LANVOVEXError(ex, lstrFuncName, g_modName)
        End Try
    End Sub

    Private Sub FillRs()

        Dim lstrFuncName As String = "FillRs"
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0)("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                ' AlphaCode is always written as a string, never DBNull, unlike the numeric
                ' columns; an empty code is saved as an empty string.
                .Rows(0)("AlphaCode") = IIf(AlphaCode = "", "", AlphaCode)
                .Rows(0)("InstrumentNumber") = IIf(InstrumentNumber = 0, System.DBNull.Value, InstrumentNumber)
                .Rows(0)("Bank") = IIf(Bank = 0, System.DBNull.Value, Bank)
                .Rows(0)("RemitBranchCode") = IIf(RemitBranchCode = 0, System.DBNull.Value, RemitBranchCode)
                ' As with the codes and numbers above, zero is saved as null: Amount 150.25 is
                ' saved as 150.25, but 0 becomes DBNull.
                .Rows(0)("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
                .Rows(0)("PaidDate") = PaidDate
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, lstrFuncName, g_modName)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Looks up by account number, alpha code and instrument number; returns True and fills the
    ''' properties when a row is found, otherwise False, with rsMain holding the empty result and
    ''' the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByRef Acno As Double, ByRef AlphaCode As String, ByRef InstrumentNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim lFuncName As String = "GetRecord"
        Dim objData As New dDDPaid
        Try
            objData = New dDDPaid
            '---------------------------
            rsMain = objData.GetRecord(Acno, AlphaCode, InstrumentNo, "", dt)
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
    ''' For an insert it reloads rsMain through GetRecord with 0, an empty code and 0 to take a
    ''' table from the data class, then appends a blank row for FillRs to fill. In other modes row 0
    ''' must come from an earlier lookup. Returns the data class's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objData As New dDDPaid
        Dim lFuncName As String = "InsertUpdateRecord"

        Try
            objData = New dDDPaid

            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0, "", 0)
                Dim mrow As DataRow
                mrow = rsMain.NewRow()
                rsMain.Rows.Add(mrow)
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            '---------------------------
            objData = Nothing

        Catch ex As Exception

            Throw LANVOVEXError(ex, lFuncName, g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetRecord but keyed on the remitting branch code, alpha code and instrument
    ''' number instead of the account number.
    ''' </summary>
    Public Function GetRecordForDDNo(ByRef plgRemitBr As Integer, ByRef pAlphaCode As String, ByRef pInstrumentNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim lFuncName As String = "GetRecordForDDNo"
        Dim objData As New dDDPaid
        Try
            objData = New dDDPaid
            '---------------------------
            rsMain = objData.GetRecordForDDNo(plgRemitBr, pAlphaCode, pInstrumentNo, "", dt)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordForDDNo = True
                Exit Function
            End If

            objData = Nothing


        Catch ex As Exception

            Throw LANVOVEXError(ex, lFuncName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Keyed on account number and instrument number, with the alpha code optional and passed as an
    ''' empty string when omitted; Acno is passed by value here, unlike in GetRecord.
    ''' </summary>
    Public Function GetRecordbyInstNo(ByVal Acno As Double, ByRef InstrumentNo As Integer, Optional ByVal AlphaCode As String = "", Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim lFuncName As String = "GetRecordbyInstNo"
        Dim objData As New dDDPaid
        Try
            objData = New dDDPaid
            '---------------------------
            rsMain = objData.GetRecordbyInstNo(Acno, InstrumentNo, AlphaCode, "", dt)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordbyInstNo = True
                Exit Function
            End If

            objData = Nothing


        Catch ex As Exception

            Throw LANVOVEXError(ex, lFuncName, g_modName)
        End Try
    End Function
End Class
