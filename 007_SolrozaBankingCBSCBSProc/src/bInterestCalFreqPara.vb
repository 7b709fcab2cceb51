' Loads, saves and deletes interest calculation frequency settings kept per account type and
' currency, and leaves all database work to dInterestCalFreqPara. GetRecord fetches the matching
' rows into rsMain and copies the first row into the four properties. InsertUpdateRecord works the
' other way: it re-reads the row for the current AcType and CurrencyCode, adds an empty row when
' none exists, copies the properties in and hands the table back to the data layer. rsMain and dr
' are shared between these calls, so FillProperties and FillRs both need rsMain to hold at least
' one row. GetBaseType and DeleteRecord pass straight through.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Public Class bInterestCalFreqPara

    Private mvarCurrencyCode As String 
    Private mvarAccountType As String 
    Private mvarCreditFrequency As String 
    Private mvarDebitFrequency As Object 
        
    ''' <summary>
    ''' Holds the rows from the latest data-layer read; only row 0 is ever copied to or from the
    ''' properties.
    ''' </summary>
    Private rsMain As New DataTable
    Private ErrorStr As String = ""
    Private dr As DataRow
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.bInterestCalFreqPara"


    Public Property CurrencyCode As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property AcType As String
        Get
            AcType = mvarAccountType
        End Get
        Set(ByVal Value As String)
            mvarAccountType = Value
        End Set
    End Property

    Public Property CreditFrequency As String
        Get
            CreditFrequency = mvarCreditFrequency
        End Get
        Set(ByVal Value As String)
            mvarCreditFrequency = Value
        End Set
    End Property

    Public Property DebitFrequency As String
        Get
            DebitFrequency = mvarDebitFrequency
        End Get
        Set(ByVal Value As String)
            mvarDebitFrequency = Value
        End Set
    End Property


    Public Function GetRecord(ByVal AcType As Long, ByVal CurrenyCode As String) As Boolean
        Dim rdi As Solroza.Banking.CBS.CBSData.dInterestCalFreqPara
        Try
            rdi = New Solroza.Banking.CBS.CBSData.dInterestCalFreqPara
            rsMain = rdi.GetRecord(AcType, CurrenyCode)
            ' With no match the properties keep their earlier values, although rsMain has already
            ' been replaced by the empty result.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError, tagged with the method and module name.
            ' Nothing is swallowed.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rdi = Nothing
        End Try
    End Function

    Private Sub FillProperties()
        Try
            Dim obj As New Solroza.General.clsFunctions
            With rsMain
                ' Null columns become empty strings, so a caller cannot tell a null value from an
                ' empty one.
                Me.AcType = IIf(IsDBNull(.Rows(0).Item("Actype")), "", .Rows(0).Item("Actype"))
                Me.CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                Me.CreditFrequency = IIf(IsDBNull(.Rows(0).Item("CrFreq")), "", .Rows(0).Item("CrFreq"))
                Me.DebitFrequency = IIf(IsDBNull(.Rows(0).Item("DrFreq")), "", .Rows(0).Item("DrFreq"))
            End With
            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' Empty values are stored as 0 for account type and both frequencies, while an empty
            ' currency code stays an empty string; for example, CreditFrequency "" writes CrFreq =
            ' 0.
            dr("Actype") = IIf(AcType = "", 0, AcType)
            dr("CurrencyCode") = IIf(CurrencyCode = "", "", CurrencyCode)
            dr("CrFreq") = IIf(CreditFrequency = "", 0, CreditFrequency)
            dr("DrFreq") = IIf(DebitFrequency = "", 0, DebitFrequency)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    Public Function InsertUpdateRecord() As Boolean
        Dim rdi As Solroza.Banking.CBS.CBSData.dInterestCalFreqPara
        Try
            ErrorStr = ""
            rdi = New Solroza.Banking.CBS.CBSData.dInterestCalFreqPara
            ' Re-reading here decides between update and insert: an existing row for this account
            ' type and currency is overwritten in place, and otherwise a blank row is appended for
            ' FillRs to fill.
            rsMain = rdi.GetRecord(Me.AcType, CurrencyCode)
            If rsMain.Rows.Count <> 0 Then
                dr = rsMain.Rows(0)
            Else
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            InsertUpdateRecord = rdi.InsertUpdateRecord(rsMain)
            ' Properties are refreshed from the saved row only on success, so on failure they
            ' still hold what the caller set.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rdi = Nothing
        End Try
    End Function

    Public Function GetBaseType(ByVal AccountType As Long, ByVal CurrencyCode As String) As Integer
        Dim rdi As Solroza.Banking.CBS.CBSData.dInterestCalFreqPara
        Try
            rdi = New Solroza.Banking.CBS.CBSData.dInterestCalFreqPara
            GetBaseType = rdi.GetBaseType(AccountType, CurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseType", gModuleName)
        Finally
            rdi = Nothing
        End Try
    End Function

    Public Function DeleteRecord(ByVal AccountType As Long, ByVal CurrencyCode As String) As Boolean
        Dim rdi As New Solroza.Banking.CBS.CBSData.dInterestCalFreqPara
        Try
            rdi = New Solroza.Banking.CBS.CBSData.dInterestCalFreqPara
            DeleteRecord = rdi.DeleteRecord(AccountType, CurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseType", gModuleName)
        Finally
            rdi = Nothing
        End Try
    End Function
End Class
