' Holds one customer card request file record in private fields exposed as properties, and moves
' it between those fields and row 0 of a DataTable that the data class dCustomerCardReqFiles loads
' and saves. GetRecord fetches the table for an Auto key and copies row 0 into the fields through
' FillProperties. InsertUpdateRecord copies the fields back through FillRs, hands the table to the
' data class, then reads Auto, SequenceNo and CreatedFileName back from row 0. The table in rsMain
' is the shared state, so an update without Insert mode writes to whatever row GetRecord last
' loaded. Every method rethrows errors wrapped by LANVOVEXError with its method name and the
' module name.
Option Explicit On

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bCustomerCardReqFiles
    Inherits BusinessCommon
    
    ''' <summary>
    ''' Module name passed to LANVOVEXError so wrapped errors identify this class as their source.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerCardReqFiles"

    Private mvarAuto As Integer
    Private mvarCardCategory As Short
    Private mvarRequestType As Short
    Private mvarCreatedFileName As String
    Private mvarFromCustNo As Integer
    Private mvarToCustNo As Integer
    Private mvarFromDate As Date
    Private mvarToDate As Date
    Private mvarFromRecNo As Integer
    Private mvarToRecNo As Integer
    Private mvarCreationOpr As Integer
    Private mvarCreationTime As Date
    Private mvarWorkingDate As Date
    Private mvarSequenceNo As Integer

    ''' <summary>
    ''' Table last returned by the data class; only its first row is ever read or written, and it
    ''' stays Nothing until GetRecord or InsertUpdateRecord assigns it.
    ''' </summary>
    Private rsMain As DataTable

    Public Property AutoId() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property CardCategory() As Short
        Get
            Return mvarCardCategory
        End Get
        Set(ByVal Value As Short)
            mvarCardCategory = Value
        End Set
    End Property

    Public Property RequestType() As Short
        Get
            Return mvarRequestType
        End Get
        Set(ByVal Value As Short)
            mvarRequestType = Value
        End Set
    End Property

    Public Property CreatedFileName() As String
        Get
            Return mvarCreatedFileName
        End Get
        Set(ByVal Value As String)
            mvarCreatedFileName = Value
        End Set
    End Property

    Public Property FromCustNo() As Integer
        Get
            Return mvarFromCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarFromCustNo = Value
        End Set
    End Property

    Public Property ToCustNo() As Integer
        Get
            Return mvarToCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarToCustNo = Value
        End Set
    End Property

    Public Property FromDate() As Date
        Get
            Return mvarFromDate
        End Get
        Set(ByVal Value As Date)
            mvarFromDate = Value
        End Set
    End Property

    Public Property ToDate() As Date
        Get
            Return mvarToDate
        End Get
        Set(ByVal Value As Date)
            mvarToDate = Value
        End Set
    End Property

    Public Property FromRecNo() As Integer
        Get
            Return mvarFromRecNo
        End Get
        Set(ByVal Value As Integer)
            mvarFromRecNo = Value
        End Set
    End Property

    Public Property ToRecNo() As Integer
        Get
            Return mvarToRecNo
        End Get
        Set(ByVal Value As Integer)
            mvarToRecNo = Value
        End Set
    End Property

    Public Property CreationOpr() As Integer
        Get
            Return mvarCreationOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCreationOpr = Value
        End Set
    End Property

    Public Property CreationTime() As Date
        Get
            Return mvarCreationTime
        End Get
        Set(ByVal Value As Date)
            mvarCreationTime = Value
        End Set
    End Property

    Public Property WorkingDate() As Date
        Get
            Return mvarWorkingDate
        End Get
        Set(ByVal Value As Date)
            mvarWorkingDate = Value
        End Set
    End Property

    Public Property SequenceNo() As Integer
        Get
            Return mvarSequenceNo
        End Get
        Set(ByVal Value As Integer)
            mvarSequenceNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs rsMain to hold at least one row; with none, the Rows(0) access fails and the error is
    ''' wrapped. Numeric columns that are DBNull become 0 and the file name becomes an empty string,
    ''' while the four date columns go through GetDateFromDB.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                mvarAuto = .Rows(0).Item("Auto")
                mvarCardCategory = IIf(IsDBNull(.Rows(0).Item("CardCategory")), 0, .Rows(0).Item("CardCategory"))
                mvarRequestType = IIf(IsDBNull(.Rows(0).Item("RequestType")), 0, .Rows(0).Item("RequestType"))
                mvarCreatedFileName = IIf(IsDBNull(.Rows(0).Item("CreatedFileName")), "", .Rows(0).Item("CreatedFileName"))
                mvarFromCustNo = IIf(IsDBNull(.Rows(0).Item("FromCustNo")), 0, .Rows(0).Item("FromCustNo"))
                mvarToCustNo = IIf(IsDBNull(.Rows(0).Item("ToCustNo")), 0, .Rows(0).Item("ToCustNo"))
                mvarFromDate = GetDateFromDB(.Rows(0).Item("FromDate"))
                mvarToDate = GetDateFromDB(.Rows(0).Item("ToDate"))
                mvarFromRecNo = IIf(IsDBNull(.Rows(0).Item("FromRecNo")), 0, .Rows(0).Item("FromRecNo"))
                mvarToRecNo = IIf(IsDBNull(.Rows(0).Item("ToRecNo")), 0, .Rows(0).Item("ToRecNo"))
                mvarCreationOpr = IIf(IsDBNull(.Rows(0).Item("CreationOpr")), 0, .Rows(0).Item("CreationOpr"))
                mvarCreationTime = GetDateFromDB(.Rows(0).Item("CreationTime"))
                mvarWorkingDate = GetDateFromDB(.Rows(0).Item("WorkingDate"))
                mvarSequenceNo = IIf(IsDBNull(.Rows(0).Item("SequenceNo")), 0, .Rows(0).Item("SequenceNo"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes every field, Auto included, into row 0, converting dates
    ''' with GetDateForDB. Row 0 must already exist, which InsertUpdateRecord arranges in Insert
    ''' mode by adding a row.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = mvarAuto
                .Rows(0).Item("CardCategory") = mvarCardCategory
                .Rows(0).Item("RequestType") = mvarRequestType
                .Rows(0).Item("CreatedFileName") = mvarCreatedFileName
                .Rows(0).Item("FromCustNo") = mvarFromCustNo
                .Rows(0).Item("ToCustNo") = mvarToCustNo
                .Rows(0).Item("FromDate") = GetDateForDB(mvarFromDate)
                .Rows(0).Item("ToDate") = GetDateForDB(mvarToDate)
                .Rows(0).Item("FromRecNo") = mvarFromRecNo
                .Rows(0).Item("ToRecNo") = mvarToRecNo
                .Rows(0).Item("CreationOpr") = mvarCreationOpr
                .Rows(0).Item("CreationTime") = GetDateForDB(mvarCreationTime)
                .Rows(0).Item("WorkingDate") = GetDateForDB(mvarWorkingDate)
                .Rows(0).Item("SequenceNo") = mvarSequenceNo
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data class gives back a non-empty table; otherwise the result
    ''' stays at its default False and the fields keep their earlier values. rsMain is replaced
    ''' either way, so a later update works on the newly returned table.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            Dim mData As dCustomerCardReqFiles
            mData = New dCustomerCardReqFiles
            rsMain = mData.GetRecord(pAuto)

            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    Call FillProperties()
                    GetRecord = True
                End If
            End If
            mData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is taken ByRef but is only read here. The Boolean result is whatever the data
    ''' class's InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim mCls As dCustomerCardReqFiles
        Try
            mCls = New dCustomerCardReqFiles

            ' For an insert, or when nothing has been loaded yet, GetRecord(0) is called to get a
            ' table with the record's columns; the new DataTable is replaced by whatever GetRecord
            ' assigns to rsMain.
            If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Me.GetRecord(0)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Adds a blank row so FillRs has a row 0 to write into when the loaded table is
                ' empty.
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' Fields are copied into the row only after the table is prepared, so the values set
            ' by the caller are what the data class receives.
            Call FillRs()
            InsertUpdateRecord = mCls.InsertUpdateRecord(rsMain)
            ' Reads back the key, sequence number and file name as they stand in row 0 after the
            ' save, so the caller sees the values the table holds once the data class returns.
            ' These assignments convert the column values implicitly, since Option Strict is not
            ' set here.
            Me.AutoId = rsMain.Rows(0).Item("Auto")
            Me.SequenceNo = rsMain.Rows(0).Item("SequenceNo")
            Me.CreatedFileName = rsMain.Rows(0).Item("CreatedFileName")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ' Releases the data object whether the save succeeded or threw.
            mCls = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Straight pass-through: builds a data object and returns its GetCustomerCardDetail string for
    ''' the account number, card number and branch code; no record fields or rsMain are used.
    ''' </summary>
    Public Function GetCustomerCardDetail(ByVal pAcNo As Double, ByVal mCardnumber As String, ByVal mbranchcode As Integer) As String
        Dim mdata As dCustomerCardReqFiles
        Try
            mdata = New dCustomerCardReqFiles

            Return (mdata.GetCustomerCardDetail(pAcNo, mCardnumber, mbranchcode))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitdetailsList", gModuleName)
        Finally
            mdata = Nothing
        End Try
    End Function
End Class
