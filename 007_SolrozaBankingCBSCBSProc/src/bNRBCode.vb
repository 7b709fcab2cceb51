' Wraps one record served by dNRBCode as a set of properties, with rsMain as the state the calls
' share. GetRecord loads a DataTable into rsMain and copies its first row into the properties.
' InsertUpdateRecord writes the properties back into that table, hands the whole table to dNRBCode
' to save, then reloads the properties from it. An update edits whatever row 0 an earlier
' GetRecord left in rsMain, while an insert fetches its own table first. Failures in the public
' methods are rethrown through LANVOVEXError, tagged with the method name and gModuleName.
Imports System.Globalization
Imports System.Threading
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bNRBCode
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bNRBCode"
    Dim mvarCode As String
    Dim mvarDescr As String
    Dim mvarLangId As String
    Dim mvarID As Short
    Dim mvarNPR As Byte

    ''' <summary>
    ''' Holds the table from the last dNRBCode.GetRecord call. Only row 0 is read or edited, and the
    ''' table is replaced on every fetch, even when the fetch finds no row.
    ''' </summary>
    Private rsMain As DataTable

#Region "Class Properties"
    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Short)
            mvarID = Value
        End Set
    End Property
    Public Property Code() As String
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As String)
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
    Public Property LangId() As String
        Get
            LangId = mvarLangId
        End Get
        Set(ByVal Value As String)
            mvarLangId = Value
        End Set
    End Property
    Public Property NPR() As Byte
        Get
            NPR = mvarNPR
        End Get
        Set(ByVal Value As Byte)
            mvarNPR = Value
        End Set
    End Property
#End Region
#Region "Class Methods"
    ''' <summary>
    ''' Does nothing when rsMain is Nothing. Rows(0) is read outside the Try, so an empty table
    ''' raises without LANVOVEXError wrapping.
    ''' </summary>
    Private Sub FillProperties()
        Dim dr As DataRow
        If rsMain IsNot Nothing Then
            dr = rsMain.Rows(0)
            Try
                ID = CType(IIf(IsDBNull(dr("ID")), 0, dr("ID")), Short)
                Code = CType(IIf(IsDBNull(dr("Code")), "", dr("Code")), String)
                Descr = CType(IIf(IsDBNull(dr("Descr")), "", dr("Descr")), String)
                LangId = CType(IIf(IsDBNull(dr("LangId")), "", dr("LangId")), String)
                ' NPR has no DBNull default. A null NPR fails the cast and is rethrown through
                ' LANVOVEXError.
                NPR = CType(dr("NPR"), Byte)
            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillProperties", gModuleName)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Insert appends a new row and any other mode overwrites row 0. ID is never written, and
    ''' LangId is taken from the current thread's UI culture rather than from the LangId property,
    ''' so a value set on LangId does not reach the table.
    ''' </summary>
    Private Sub FillRs(ByRef UpdateMode As DataUpdateEnum)
        Dim dr As DataRow
        Dim ci As CultureInfo
        Dim strLang As String = ""
        If rsMain IsNot Nothing Then
            ci = Thread.CurrentThread.CurrentUICulture
            strLang = ci.TextInfo.CultureName
            Try
                If UpdateMode = DataUpdateEnum.Insert Then
                    dr = rsMain.NewRow
                    ' Empty strings are stored as DBNull, and FillProperties turns DBNull back
                    ' into an empty string; for example Descr = "" saves as null and reloads as
                    ' "".
                    dr("Code") = IIf(Code = "", DBNull.Value, Code)
                    dr("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                    dr("LangId") = IIf(strLang = "", DBNull.Value, strLang)
                    dr("NPR") = NPR
                    rsMain.Rows.Add(dr)
                Else
                    dr = rsMain.Rows(0)
                    dr("Code") = IIf(Code = "", DBNull.Value, Code)
                    dr("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                    dr("LangId") = IIf(strLang = "", DBNull.Value, strLang)
                    dr("NPR") = NPR
                End If
            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillRs", gModuleName)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when dNRBCode returns a table with at least one row, and in that case the
    ''' properties are overwritten from row 0. When there is no row, the properties keep their old
    ''' values, but rsMain still holds the empty or Nothing result.
    ''' </summary>
    Public Function GetRecord(ID As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim rsRet As Boolean
        Dim vRs As dNRBCode
        Try
            vRs = New dNRBCode
            rsMain = vRs.GetRecord(ID, Nothing)
            rsRet = False
            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    rsRet = True
                End If
            End If
            vRs = Nothing
            Return rsRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim vRs As New dNRBCode
        Try
            vRs = New dNRBCode
            If UpdateMode = DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then rsMain = New DataTable
            ' For an insert, rsMain is refetched with key 0 before FillRs appends the new row to
            ' it.
            If UpdateMode = DataUpdateEnum.Insert Then GetRecord(0)
            FillRs(UpdateMode)
            InsertUpdateRecord = vRs.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 of rsMain after the data layer has saved the
            ' table.
            FillProperties()
            vRs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes straight through to dNRBCode.GetAutoNo; errors are tagged "AutoNo" rather than with
    ''' the method name.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Dim vRs As dNRBCode
        Try
            vRs = New dNRBCode
            GetAutoNo = vRs.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            vRs = Nothing
        End Try
    End Function
#End Region
End Class
