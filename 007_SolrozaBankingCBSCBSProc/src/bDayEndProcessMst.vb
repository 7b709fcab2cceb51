' Holds one day-end process row (code, name, indicator) and passes the other day-end work straight
' to dDayEndProcessMst. GetRecord is the only method here that fills the properties. It swaps
' rsMain for the data layer's table and copies row 0 across, or clears the properties when nothing
' is found. The other methods create a new data object on each call and return its table or result
' unchanged, without touching the properties.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Math

''' <summary>
''' Business object for one day-end step (code, name, indicator), loaded through dDayEndProcessMst.
''' Every method rethrows errors through LANVOVEXError, tagged with the method name and g_modName.
''' </summary>
Public Class bDayEndProcessMst
    Inherits BusinessCommon

    Private Const g_modName As String = "CBSProc.bDayEndProcess"

    Private mCode As DayEndProcessInd
    Private mName As String = ""
    Private mIndicator As Int16 = 0
    ''' <summary>
    ''' Starts empty and is replaced by GetRecord; FillProperties and FillRs touch only row 0, so a
    ''' row must be loaded before either of them runs.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property Code() As DayEndProcessInd
        Get
            Return mCode
        End Get
        Set(ByVal Value As DayEndProcessInd)
            mCode = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property Indicator() As Int16
        Get
            Return mIndicator
        End Get
        Set(ByVal Value As Int16)
            mIndicator = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try

            With rsMain

                ' A DBNull column falls back to 0 or an empty string, and the Object that IIf
                ' returns is converted implicitly to the enum, String or Int16 property type on
                ' assignment.
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                Indicator = IIf(IsDBNull(.Rows(0).Item("Indicator")), 0, .Rows(0).Item("Indicator"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Code") = Code
                ' An empty Name is written back as DBNull, and FillProperties reads DBNull back as
                ' an empty string, so the two are treated as the same value.
                .Rows(0).Item("Name") = IIf(Name = "", System.DBNull.Value, Name) '****
                .Rows(0).Item("Indicator") = Indicator
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    Public Function GetRecord(ByVal pCode As DayEndProcessInd) As Boolean
        Try
            Dim objData As New dDayEndProcessMst

            rsMain = objData.GetRecord(pCode)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                ' Clearing the properties on a miss keeps values from an earlier successful lookup
                ' from surviving a later failed one; Code is set to the enum value 0.
                Code = 0
                Name = ""
                Indicator = 0
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    Public Function GetList() As DataTable
        Try
            Dim objData As New dDayEndProcessMst
            Dim ResultRows As DataTable
            ResultRows = objData.GetList()
            ' Releasing the data object does not affect ResultRows, which already holds the
            ' returned table.
            objData = Nothing
            Return ResultRows

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try


    End Function

    Public Function UpdateIndicator(ByVal pCode As DayEndProcessInd, ByVal pIndicator As Int16) As Boolean
        Dim objData As New dDayEndProcessMst

        Try
            ' The Boolean comes straight from the data layer, and the Finally block runs whether
            ' the call returns or throws.
            Return objData.UpdateIndicator(pCode, pIndicator)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateIndicator", g_modName)
        Finally
            objData = Nothing
        End Try


    End Function


    Public Function GetListForFasVoucherEntry() As DataTable
        Try
            Dim objData As New dDayEndProcessMst
            Dim ResultRows As DataTable
            ResultRows = objData.GetListForFasVoucherEntry()
            objData = Nothing
            Return ResultRows

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the working date through unchanged; the method returns nothing and reports failure
    ''' only by throwing.
    ''' </summary>
    Public Sub UpdateLockerOperationOutTime(ByVal dtWorkingDate As Date)
        Try
            Dim objData As New dDayEndProcessMst
            objData.UpdateLockerOperationOutTime(dtWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLockerOperationOutTime", g_modName)
        End Try

    End Sub

    Public Sub UpdateReceivableProduct(ByVal dtWorkingDate As Date)
        Try
            Dim objData As New dDayEndProcessMst
            objData.UpdateReceivableProduct(dtWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateReceivableProduct", g_modName)
        End Try

    End Sub

    Public Sub UpdateProductForReceivableProd(ByVal dtWorkingDate As Date)
        Try
            Dim objData As New dDayEndProcessMst
            objData.UpdateProductForReceivableProd(dtWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateProductForReceivableProd", g_modName)
        End Try

    End Sub

End Class
