' Keeps one member-control record in memory: a lookup loads a table into rsMain and copies its
' first row into the six properties, and a save copies the properties back into that row and sends
' the whole table to dMemberControl. Zero and empty values stand for database NULL in both
' directions. An update save on a fresh instance loads the record by Code first; otherwise it
' writes into whatever rsMain already holds. GetList works apart from this state.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bMemberControl
    Inherits BusinessCommon
    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bMemberControl"
    Private mvarCode As Integer
    Private mvarBaseType As Short
    Private mvarSocAcType As Short
    Private mvarMemACTYPE As Short
    Private mvarCurrencycode As String
    Private mvarStatus As Short
    ''' <summary>
    ''' Last table loaded by a lookup or save; FillProperties and FillRs only ever touch its row 0.
    ''' </summary>
    Private rsMain As DataTable
#Region "Properties Region ..."
    Public Property Code() As Integer
        Get
            Return mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property
    Public Property BaseType() As Short
        Get
            Return mvarBaseType
        End Get
        Set(ByVal value As Short)
            mvarBaseType = value
        End Set
    End Property
    Public Property SocAcType() As Short
        Get
            Return mvarSocAcType
        End Get
        Set(ByVal value As Short)
            mvarSocAcType = value
        End Set
    End Property
    Public Property MemACTYPE() As Short
        Get
            Return mvarMemACTYPE
        End Get
        Set(ByVal value As Short)
            mvarMemACTYPE = value
        End Set
    End Property
    Public Property Currencycode() As String
        Get
            Return mvarCurrencycode
        End Get
        Set(ByVal value As String)
            mvarCurrencycode = value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property
#End Region
#Region "Private Methods Region ..."
    ''' <summary>
    ''' Maps NULL to 0, or to "" for Currencycode, so a NULL Status reads back as 0. IIf returns
    ''' Object, which is converted to the property type on assignment, so a stored number outside
    ''' the Short range raises an overflow that is rethrown. An empty table fails at Rows(0).
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Code = IIf(IsDBNull(.Rows(0).Item("Code")) = True, 0, .Rows(0).Item("Code"))
                BaseType = IIf(IsDBNull(.Rows(0).Item("BaseType")) = True, 0, .Rows(0).Item("BaseType"))
                SocAcType = IIf(IsDBNull(.Rows(0).Item("SocAcType")) = True, 0, .Rows(0).Item("SocAcType"))
                MemACTYPE = IIf(IsDBNull(.Rows(0).Item("MemACTYPE")) = True, 0, .Rows(0).Item("MemACTYPE"))
                Currencycode = IIf(IsDBNull(.Rows(0).Item("Currencycode")) = True, "", .Rows(0).Item("Currencycode"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")) = True, 0, .Rows(0).Item("Status"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties: 0 and "" are written as DBNull, so a real stored 0 comes back as
    ''' NULL after a round trip; Code alone is written as is. A Nothing Currencycode compares equal
    ''' to "" in VB and also becomes DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Code") = Code
                .Rows(0).Item("BaseType") = IIf(BaseType = 0, System.DBNull.Value, BaseType)
                .Rows(0).Item("SocAcType") = IIf(SocAcType = 0, System.DBNull.Value, SocAcType)
                .Rows(0).Item("MemACTYPE") = IIf(MemACTYPE = 0, System.DBNull.Value, MemACTYPE)
                .Rows(0).Item("Currencycode") = IIf(Currencycode = "", System.DBNull.Value, Currencycode)
                .Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region
#Region "Public Methods Region ..."
    ''' <summary>
    ''' rsMain is replaced even when no row comes back; then the result stays False and the
    ''' properties keep their earlier values. A nonzero row count converts to True.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Short) As Boolean
        Dim objMemberControl As dMemberControl
        Try
            objMemberControl = New dMemberControl
            rsMain = objMemberControl.GetRecord(pCode, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objMemberControl = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The flag picks the data call, not the value: pIsForMember True sends pSocAcType to
    ''' GetRecordByMember, False sends it to GetRecordBySocietyType. Either way only the first row
    ''' fills the properties.
    ''' </summary>
    Public Function GetRecordBySocietyType(ByVal pSocAcType As Short, Optional ByVal pIsForMember As Boolean = False) As Boolean
        Dim objMemberControl As dMemberControl

        Try
            objMemberControl = New dMemberControl
            If pIsForMember Then
                rsMain = objMemberControl.GetRecordByMember(pSocAcType)
            Else
                rsMain = objMemberControl.GetRecordBySocietyType(pSocAcType)
            End If


            If rsMain.Rows.Count Then
                FillProperties()
                GetRecordBySocietyType = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySocietyType", gModuleName)
        Finally
            objMemberControl = Nothing
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objMemberControl As dMemberControl
        Dim r As DataRow

        Try
            objMemberControl = New dMemberControl
            ' With nothing loaded yet, the record is loaded by Code first; an insert takes only
            ' the table and keeps the properties as set. GetRecord narrows Code to Short, so a
            ' value outside -32768 to 32767 raises an overflow.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then rsMain = objMemberControl.GetRecord(Code, "") Else GetRecord(Code)
            End If

            ' An insert adds a blank row at index 0 so FillRs fills it; a row already loaded moves
            ' to index 1 and is sent along unchanged. Each further insert on the same instance
            ' adds another row on top.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                r = rsMain.NewRow
                rsMain.Rows.InsertAt(r, 0)
            End If

            FillRs()
            ' Success is whatever the data object's save returns for the whole table.
            InsertUpdateRecord = objMemberControl.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objMemberControl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads through a fresh data object and leaves rsMain and the properties untouched.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objMemberControl As dMemberControl
        Try
            objMemberControl = New dMemberControl
            GetList = objMemberControl.GetList

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objMemberControl = Nothing
        End Try
    End Function
#End Region

End Class
