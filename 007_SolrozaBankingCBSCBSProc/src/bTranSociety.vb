' Passes society and dividend transaction requests to the data layer: each public method creates a
' fresh dTranSociety, forwards its arguments unchanged and returns the result, and only
' GetResolutionNumber and InsertIntoTrnDividendDtl reshape that result. No state is kept between
' calls, so the methods can be called in any order. Any exception from the data layer is caught
' and rethrown as the exception LANVOVEXError builds from it, a method label and g_modName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTranSociety
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name handed to LANVOVEXError with the method label on every caught exception in this
    ''' class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTranSociety"

    Public Function GetRecord(ByVal strSql As String) As DataTable
        Dim objdTranSociety As New dTranSociety
        Try
            Return objdTranSociety.GetRecord(strSql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objdTranSociety = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True and fills both ByRef outputs from the first row when a row exists for the
    ''' account. With no rows it returns False and leaves strResolutionNo and dtResolutionDate as
    ''' the caller passed them.
    ''' </summary>
    Public Function GetResolutionNumber(ByVal dblAcno As Double, ByRef strResolutionNo As String, ByRef dtResolutionDate As Object) As Boolean
        Dim rsMain As DataTable
        Dim objdTranSociety As New dTranSociety
        Try
            rsMain = objdTranSociety.GetResolutionNumber(dblAcno)
            If rsMain.Rows.Count > 0 Then
                ' Column 0 reaches the String through implicit conversion. The date output is
                ' typed Object so it can carry DBNull.
                strResolutionNo = rsMain.Rows(0)(0)
                ' A NULL date is handed back as DBNull.Value rather than a Date, so callers must
                ' test for DBNull before using it as a date.
                dtResolutionDate = IIf(IsDBNull(rsMain.Rows(0)(1)), DBNull.Value, rsMain.Rows(0)(1))
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetResolutionNumber", g_modName)
        End Try
    End Function

    Public Function GetMemberAcList(ByVal dblAcno As Double) As DataTable
        Dim objdTranSociety As New dTranSociety
        Try
            Return objdTranSociety.GetMemberAcList(dblAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMemberAcList", g_modName)
        End Try
    End Function

    Public Function GetDistAcList(ByVal mCustNo As Double, ByVal ResolutionNumber As String) As DataTable
        Dim objdTranSociety As New dTranSociety
        Try
            Return objdTranSociety.GetDistAcList(mCustNo, ResolutionNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistAcList", g_modName)
        End Try
    End Function

    Public Function GetSocietyAcList(ByVal ResolutionNumber As String) As DataTable
        Dim objdTranSociety As New dTranSociety
        Try
            Return objdTranSociety.GetSocietyAcList(ResolutionNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSocietyAcList", g_modName)
        End Try
    End Function

    Public Function GetDirectSociety(ByVal acno As Double) As String
        Dim objdTranSociety As New dTranSociety
        Try
            Return objdTranSociety.GetDirectSociety(acno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSocietyAcList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the data layer's result is above zero. A result of zero or less gives
    ''' False rather than an exception.
    ''' </summary>
    Public Function InsertIntoTrnDividendDtl(ByVal strInsert As String) As Boolean
        Dim objdTranSociety As New dTranSociety
        Try
            If objdTranSociety.InsertIntoTrnDividendDtl(strInsert) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoTrnDividendDtl", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' socMember defaults to Nothing, which for Int16 is 0, so a caller that omits it passes 0 to
    ''' the data layer.
    ''' </summary>
    Public Function GetMemberDetails(ByVal acno As Int64, Optional ByVal socMember As Int16 = Nothing) As DataTable
        Dim objdTranSociety As New dTranSociety
        Try
            Return objdTranSociety.GetMemberDetails(acno, socMember)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMemberDetails", g_modName)
        End Try
    End Function

    Public Function RollBackDailyEntry(ByVal tdBatchNo As Int64, ByVal ScrollId As Int64) As Boolean
        Dim objdTranSociety As New dTranSociety
        Try
            Return objdTranSociety.RollBackDailyEntry(tdBatchNo, ScrollId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RollBackDailyEntry", g_modName)
        End Try
    End Function

    Public Function TrnSocietyDividendData(ByVal tdBatchNo As Int64, ByVal ScrollId As Int64) As DataTable
        Dim objdTranSociety As New dTranSociety
        Try
            Return objdTranSociety.TrnSocietyDividendData(tdBatchNo, ScrollId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TrnSocietyDividendData", g_modName)
        End Try
    End Function

End Class
