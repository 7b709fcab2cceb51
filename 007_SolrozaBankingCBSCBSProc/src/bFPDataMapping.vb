' Keeps one record of a data mapping table as typed properties and moves it to and from row 0 of a
' DataTable supplied by the CBSData dFPDataMapping class. GetRecord loads the row and copies it
' into the properties. InsertUpdateRecord copies the properties back into the row, adding a fresh
' row first when nothing is loaded or an insert is requested, then hands the table to the data
' layer. The private rsMain table is the state these two share, so an update writes over whatever
' row the last GetRecord loaded. The three list functions skip that state and return data-layer
' tables directly.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData.dFPDataMapping
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bFPDataMapping
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bFPDataMapping"

    Public ErrorStr As String
    Private mvarFPDataBatchId As Integer
    Public Property FPDataBatchId() As Integer
        Get
            Return mvarFPDataBatchId
        End Get
        Set(ByVal value As Integer)
            mvarFPDataBatchId = value
        End Set
    End Property


    Private mvarFPDataAuto As Integer
    Public Property FPDataAuto() As Integer
        Get
            Return mvarFPDataAuto
        End Get
        Set(ByVal value As Integer)
            mvarFPDataAuto = value
        End Set
    End Property


    Private mvarEntryType As enThumbEntryType
    Public Property EntryType() As enThumbEntryType
        Get
            Return mvarEntryType
        End Get
        Set(ByVal value As enThumbEntryType)
            mvarEntryType = value
        End Set
    End Property


    Private mvarCustNo As Integer
    Public Property CustNo() As Integer
        Get
            Return mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
        End Set
    End Property


    Private mvarAcno As Double
    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property


    Private mvarSignatoriesNo As Integer
    Public Property SignatoriesNo() As Integer
        Get
            Return mvarSignatoriesNo
        End Get
        Set(ByVal value As Integer)
            mvarSignatoriesNo = value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is Short while the property is Integer; with Option Strict Off a value
    ''' that is set is narrowed implicitly, so it must lie between -32768 and 32767 or the
    ''' assignment throws an OverflowException.
    ''' </summary>
    Private mvarStatus As Short
    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Private mvarEntryTime As DateTime

    Public Property EntryTime() As DateTime
        Get
            Return mvarEntryTime
        End Get
        Set(ByVal value As DateTime)
            mvarEntryTime = value
        End Set
    End Property

    ''' <summary>
    ''' Table last returned by the data layer; only its row 0 is read or filled, and the whole table
    ''' is replaced on every GetRecord call.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' EntryTime is read here as well, so after GetRecord it holds the stored entry time.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain.Rows(0)
                ' Each DBNull column becomes 0 here, and FillRs stores 0 back as DBNull for
                ' CustNo, Acno, SignatoriesNo and Status, so those nulls survive a load-and-save
                ' round trip.
                mvarFPDataBatchId = IIf(IsDBNull(.Item("FPDataBatchId")), 0, .Item("FPDataBatchId"))
                mvarFPDataAuto = IIf(IsDBNull(.Item("FPDataAuto")), 0, .Item("FPDataAuto"))
                mvarEntryType = IIf(IsDBNull(.Item("EntryType")), 0, .Item("EntryType"))
                mvarCustNo = IIf(IsDBNull(.Item("CustNo")), 0, .Item("CustNo"))
                mvarAcno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                mvarSignatoriesNo = IIf(IsDBNull(.Item("SignatoriesNo")), 0, .Item("SignatoriesNo"))
                mvarStatus = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                ' A null EntryTime becomes Nothing, which for a DateTime is DateTime.MinValue.
                mvarEntryTime = IIf(IsDBNull(.Item("EntryTime")), Nothing, .Item("EntryTime"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    Private Sub FillRs()

        Try
            With rsMain.Rows(0)

                ' The two key columns and EntryType are written as they stand, so a 0 is stored as
                ' 0 rather than as a null.
                .Item("FPDataBatchId") = mvarFPDataBatchId

                .Item("FPDataAuto") = mvarFPDataAuto


                .Item("EntryType") = mvarEntryType

                .Item("CustNo") = IIf(mvarCustNo = 0, DBNull.Value, mvarCustNo)
                .Item("Acno") = IIf(mvarAcno = 0, DBNull.Value, mvarAcno)
                .Item("SignatoriesNo") = IIf(mvarSignatoriesNo = 0, DBNull.Value, mvarSignatoriesNo)
                .Item("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
                .Item("EntryTime") = GetDateForDB(mvarEntryTime)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : GetRecord
    ' DateTime  : 4/3/2007 13:21
    '---------------------------------------------------------------------------------------

    Public Function GetRecord(ByVal pBatchId As Integer, ByVal FPDataAuto As Long) As Boolean

        Dim objData As Solroza.Banking.CBS.CBSData.dFPDataMapping

        Try

            objData = New Solroza.Banking.CBS.CBSData.dFPDataMapping

            rsMain = objData.GetRecord(pBatchId, FPDataAuto)

            ' With zero rows the function falls through to its default result of False and the
            ' properties keep their old values, even though rsMain has already been replaced by
            ' the empty result.
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing

        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : InsertUpdateRecord
    ' DateTime  : 4/3/2007 13:21
    '---------------------------------------------------------------------------------------

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objData As Solroza.Banking.CBS.CBSData.dFPDataMapping

        Dim bFlag As Boolean

        Dim rRow As DataRow

        Try

            objData = New Solroza.Banking.CBS.CBSData.dFPDataMapping

            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 OrElse UpdateMode = DataUpdateEnum.Insert Then

                ' Reusing GetRecord with -1, -1 swaps rsMain for a table with the data layer's
                ' column layout; the row added next is the one FillRs writes when that lookup
                ' returns no rows.
                Call GetRecord(-1, -1)      'To Get Structure of Table
                rRow = rsMain.NewRow()
                rsMain.Rows.Add(rRow)

            End If
            ' In update mode this overwrites row 0 of the table loaded by the last GetRecord, so
            ' GetRecord must come first for the save to reach the intended record.
            Call FillRs()
            ' The data layer's result is returned unchanged; UpdateMode is passed ByRef but is not
            ' altered here.
            bFlag = objData.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = bFlag

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing

        End Try

    End Function


    '---------------------------------------------------------------------------------------
    ' Procedure : GetRecordByFPDataAuto
    ' DateTime  : 4/6/2007 16:36
    '---------------------------------------------------------------------------------------

    Public Function GetRecordByFPDataAuto(ByVal FPDataAuto As Long) As DataTable

        Try

            Dim objData As New Solroza.Banking.CBS.CBSData.dFPDataMapping
            Return objData.GetRecordByFPDataAuto(FPDataAuto)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByFPDataAuto", gModuleName)
        End Try

    End Function

    Public Function GetRecordByFPDataBatchId(ByVal FPDataBatchId As Long) As DataTable

        Try

            Dim objData As New Solroza.Banking.CBS.CBSData.dFPDataMapping
            ' The Long id is turned into a String with CStr before the data-layer call, whereas
            ' GetRecordByFPDataAuto passes its Long as it is.
            Return objData.GetRecordByFPDataBatchId(CStr(FPDataBatchId))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByFPDataBatchId", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the customer number straight to the data layer and returns its table without touching
    ''' rsMain or the properties.
    ''' </summary>
    Public Function GetListForCustomer(pCustNo As Integer) As DataTable

        Try

            Dim objData As New Solroza.Banking.CBS.CBSData.dFPDataMapping
            Return objData.GetListForCustomer(pCustNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomer", gModuleName)
        End Try

    End Function


End Class
