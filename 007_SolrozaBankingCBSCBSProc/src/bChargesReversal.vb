' Holds one charges reversal record as typed properties and moves it between them and the
' DataTable rsMain, which the dChargesReversal data object loads and saves. GetRecord fetches a
' record by key and fills the properties from row 0. InsertUpdateRecord writes the properties into
' row 0, passes the table to the data object and, on success, reads the row back. GetNextBatchid
' passes the data object's value through and touches no property. Most columns treat 0 and DBNull
' as the same value, but Auto, Batchid and InspAuto are stored as they stand.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bChargesReversal
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with each method name to LANVOVEXError, so a rethrown error names the class and
    ''' method it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesReversal"

    ''' <summary>
    ''' Replaced by GetRecord and read or written only at row 0 by FillProperties and FillRs;
    ''' InsertUpdateRecord sends all of it to the data object.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set only when GetRecord finds no row, to the Trn0551 message, and never cleared in this
    ''' class.
    ''' </summary>
    Public strError As String

    Dim mvarAuto As Integer
    Dim mvarBranchCode As Integer
    Dim mvarBatchid As Integer
    Dim mvarTrndate As Object
    Dim mvarAcNo As Double
    Dim mvarChargesAmt As Decimal
    Dim mvarInspAuto As Integer
    Dim mvarChgApplyDate As Object
    Dim mvarReversalAmt As Decimal
    Dim mvarOpr As Short
    Dim mvarentryNode As Integer
    Dim mvarSpr As Short
    Dim mvarAuthoNode As Integer
    Dim mvarAuthorised As Short
    Dim mvarStatus As Short
    ''' <summary>
    ''' Created with the instance and reached through ObjData, so every call on one object goes to
    ''' the same data object.
    ''' </summary>
    Private _ObjData As New Solroza.Banking.CBS.CBSData.dChargesReversal

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property Branchcode() As Integer
        Get
            Branchcode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Batchid() As Integer
        Get
            Batchid = mvarBatchid
        End Get
        Set(ByVal Value As Integer)
            mvarBatchid = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property Trndate() As Object
        Get
            Trndate = mvarTrndate
        End Get
        Set(ByVal Value As Object)
            mvarTrndate = Value
        End Set
    End Property

    Public Property InspAuto() As Integer
        Get
            InspAuto = mvarInspAuto
        End Get
        Set(ByVal Value As Integer)
            mvarInspAuto = Value
        End Set
    End Property

    Public Property ChgApplyDate() As Object
        Get
            ChgApplyDate = mvarChgApplyDate
        End Get
        Set(ByVal Value As Object)
            mvarChgApplyDate = Value
        End Set
    End Property

    Public Property ReversalAmt() As Decimal
        Get
            ReversalAmt = mvarReversalAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarReversalAmt = Value
        End Set
    End Property

    Public Property ChargesAmt() As Decimal
        Get
            ChargesAmt = mvarChargesAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarChargesAmt = Value
        End Set
    End Property

    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarentryNode
        End Get
        Set(ByVal Value As Integer)
            mvarentryNode = Value
        End Set
    End Property

    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Short)
            mvarSpr = Value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Private ReadOnly Property ObjData() As Solroza.Banking.CBS.CBSData.dChargesReversal
        Get
            Return _ObjData
        End Get
    End Property

    ''' <summary>
    ''' Reads row 0 into the properties. DBNull becomes 0 for each non-date column, while Trndate
    ''' and ChgApplyDate go through GetDateForDB. Opr, Spr, Status and Authorised are Short, so a
    ''' stored value outside -32768 to 32767 makes the conversion throw. With rsMain Nothing it does
    ''' nothing; because Rows(0) is read before Try, an empty table throws without the LANVOVEXError
    ''' wrap.
    ''' </summary>
    Private Sub FillProperties()
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    ' With Option Strict Off, IIf returns Object and the assignment converts it to
                    ' the property type at run time. A value that does not fit raises an
                    ' exception, which is rethrown through LANVOVEXError.
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    Branchcode = IIf(IsDBNull(.Item("Branchcode")), 0, .Item("Branchcode"))
                    Batchid = IIf(IsDBNull(.Item("Batchid")), 0, .Item("Batchid"))
                    Acno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                    Trndate = GetDateForDB(.Item("Trndate"))
                    InspAuto = IIf(IsDBNull(.Item("InspAuto")), 0, .Item("InspAuto"))
                    ChgApplyDate = GetDateForDB(.Item("ChgApplyDate"))
                    ChargesAmt = IIf(IsDBNull(.Item("ChargesAmt")), 0, .Item("ChargesAmt"))
                    ReversalAmt = IIf(IsDBNull(.Item("ReversalAmt")), 0, .Item("ReversalAmt"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                    Spr = IIf(IsDBNull(.Item("Spr")), 0, .Item("Spr"))
                    AuthoNode = IIf(IsDBNull(.Item("AuthoNode")), 0, .Item("AuthoNode"))
                    Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                    Authorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))

                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reverses FillProperties with one difference: Auto, Batchid and InspAuto are written
    ''' unchanged, so 0 stays 0, while every other numeric 0 becomes DBNull. For example, Batchid 0
    ''' is saved as 0 and ChargesAmt 0 as DBNull, and both read back as 0. Row 0 must exist, or the
    ''' indexer throws and the error is rethrown.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                .Item("Auto") = Auto
                .Item("Branchcode") = IIf(Branchcode = 0, DBNull.Value, Branchcode)
                .Item("Batchid") = Batchid
                ' Acno is a Double compared exactly with 0, so only an exact zero is stored as
                ' DBNull.
                .Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Item("Trndate") = GetDateForDB(Trndate)
                .Item("InspAuto") = InspAuto
                .Item("ChgApplyDate") = GetDateForDB(ChgApplyDate)
                .Item("ChargesAmt") = IIf(ChargesAmt = 0, DBNull.Value, ChargesAmt)
                .Item("ReversalAmt") = IIf(ReversalAmt = 0, DBNull.Value, ReversalAmt)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Item("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
                .Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' rsMain is assigned before the check. After a miss it holds whatever the data object
    ''' returned, Nothing or an empty table, the properties keep their earlier values, and the
    ''' method returns False with strError set.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            rsMain = ObjData.GetRecord(pAuto, Nothing)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                GetRecord = False
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data object's next batch id unchanged. Nothing here stores it in Batchid, so a
    ''' caller that wants it saved must set Batchid before calling InsertUpdateRecord.
    ''' </summary>
    Public Function GetNextBatchid() As Integer
        Try
            GetNextBatchid = ObjData.GetNextBatchid
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchid", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' For Insert, it loads key 0 and adds a new row; FillRs writes row 0, which is that new row
    ''' when the load returned an empty table. For other modes, rsMain must already hold a row from
    ''' GetRecord; if it is Nothing, a fresh empty table makes FillRs fail. The data object's answer
    ''' is returned, and only True refreshes the properties, so they then show what the data layer
    ''' left in the row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpDateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpDateMode = EnumClass.DataUpdateEnum.Insert Then
                ' A miss here also sets strError, even though the insert goes on.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            InsertUpdateRecord = ObjData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
