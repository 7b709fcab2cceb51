' Loads, holds and saves one transaction audit record through the dTrnAudit data layer. Each Get
' method replaces the private table rsMain with the data layer's result and, when it has rows,
' copies row 0 into the properties. InsertUpdateRecord goes the other way: it writes the
' properties into row 0, using a fresh row for inserts, and hands the whole table to the data
' layer. Because properties and table are shared state, an update only targets whatever record a
' previous Get call left in row 0. Exceptions are rethrown after being wrapped by LANVOVEXError
' with the method name and this class name.
#Region " Imports "
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
#End Region

Public Class bTrnAudit : Inherits BusinessCommon
#Region " Constants "
    ''' <summary>
    ''' Passed to LANVOVEXError so that errors raised here name this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnAudit"
#End Region

#Region " Property Declarations "
    ''' <summary>
    ''' Backing fields for the public properties below. FillProperties and FillRs move them to and
    ''' from row 0 of rsMain, matching each one to a column of the same name.
    ''' </summary>
    Dim mvarTrnDate As Date
    Dim mvarAuto As Integer
    Dim mvarAuditSrNo As Double
    Dim mvarStatus As Integer
    Dim mvarBusinessDate As Date
    Dim mvarOurAcType As Integer
    Dim mvarOurAcNo As Long
    Dim mvarAcNo As String
    Dim mvarCrDr As String
    Dim mvarAmount As Decimal
    Dim mvarCode As Integer
    Dim mvarChannelName As String
    Dim mvarTerminalType As String
    Dim mvarDescr As String
    Dim mvarCardNo As String
    Dim mvarActionCode As Integer
    Dim mvarMsgIDCode As Integer
    Dim mvarTrnOption As Integer
    Dim mvarRetrievalRefNo As String
    Dim mvarCardTrnFileAuto As Integer
    Dim mvarTrnMode As Short

    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = value
        End Set
    End Property

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property AuditSrNo() As Double
        Get
            AuditSrNo = mvarAuditSrNo
        End Get
        Set(ByVal Value As Double)
            mvarAuditSrNo = value
        End Set
    End Property

    ''' <summary>
    ''' The property is declared Short while its backing field is Integer, so values pass through a
    ''' Short on the way in and out.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property BusinessDate() As Date
        Get
            BusinessDate = mvarBusinessDate
        End Get
        Set(ByVal Value As Date)
            mvarBusinessDate = value
        End Set
    End Property

    Public Property OurAcType() As Short
        Get
            OurAcType = mvarOurAcType
        End Get
        Set(ByVal Value As Short)
            mvarOurAcType = value
        End Set
    End Property

    Public Property OurAcNo() As Long
        Get
            OurAcNo = mvarOurAcNo
        End Get
        Set(ByVal Value As Long)
            mvarOurAcNo = value
        End Set
    End Property

    Public Property AcNo() As String
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As String)
            mvarAcNo = value
        End Set
    End Property

    Public Property CrDr() As String
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As String)
            mvarCrDr = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = value
        End Set
    End Property

    Public Property ChannelName() As String
        Get
            ChannelName = mvarChannelName
        End Get
        Set(ByVal Value As String)
            mvarChannelName = value
        End Set
    End Property

    Public Property TerminalType() As String
        Get
            TerminalType = mvarTerminalType
        End Get
        Set(ByVal Value As String)
            mvarTerminalType = value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = value
        End Set
    End Property

    Public Property CardNo() As String
        Get
            CardNo = mvarCardNo
        End Get
        Set(ByVal Value As String)
            mvarCardNo = value
        End Set
    End Property

    Public Property ActionCode() As Integer
        Get
            ActionCode = mvarActionCode
        End Get
        Set(ByVal Value As Integer)
            mvarActionCode = value
        End Set
    End Property

    Public Property MsgIDCode() As Integer
        Get
            MsgIDCode = mvarMsgIDCode
        End Get
        Set(ByVal Value As Integer)
            mvarMsgIDCode = value
        End Set
    End Property

    Public Property TrnOption() As Integer
        Get
            TrnOption = mvarTrnOption
        End Get
        Set(ByVal Value As Integer)
            mvarTrnOption = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the field that FillRs and FillProperties map to the RetrievalRefNo column.
    ''' </summary>
    Public Property RetrievalReferanceNumber() As String
        Get
            RetrievalReferanceNumber = mvarRetrievalRefNo
        End Get
        Set(ByVal Value As String)
            mvarRetrievalRefNo = value
        End Set
    End Property

    Public Property CardTrnFileAuto() As Integer
        Get
            CardTrnFileAuto = mvarCardTrnFileAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCardTrnFileAuto = value
        End Set
    End Property

    Public Property TrnMode() As Short
        Get
            TrnMode = mvarTrnMode
        End Get
        Set(ByVal Value As Short)
            mvarTrnMode = value
        End Set
    End Property

#End Region

#Region " Private Variables "
    ''' <summary>
    ''' Table from the most recent data-layer call. All reads and writes go through its row 0, so it
    ''' ties the Get methods, InsertUpdateRecord and the fill routines together. It is Nothing until
    ''' one of them runs.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow
#End Region

    ''' <summary>
    ''' Requires rsMain to hold at least one row; every caller checks Rows.Count first. A DBNull
    ''' column becomes Date.MinValue for dates, 0 for numbers and an empty string for text. For
    ''' example, a row with Amount DBNull and TrnDate DBNull leaves Amount = 0 and TrnDate =
    ''' Date.MinValue. The last six columns are written straight to their fields, which has the same
    ''' effect as going through their setters.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), Date.MinValue, rsMain.Rows(0).Item("TrnDate"))
            Auto = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            AuditSrNo = IIf(IsDBNull(rsMain.Rows(0).Item("AuditSrNo")), 0, rsMain.Rows(0).Item("AuditSrNo"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            BusinessDate = IIf(IsDBNull(rsMain.Rows(0).Item("BusinessDate")), Date.MinValue, rsMain.Rows(0).Item("BusinessDate"))
            OurAcType = IIf(IsDBNull(rsMain.Rows(0).Item("OurAcType")), 0, rsMain.Rows(0).Item("OurAcType"))
            OurAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("OurAcNo")), 0, rsMain.Rows(0).Item("OurAcNo"))
            AcNo = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), "", rsMain.Rows(0).Item("Acno"))
            CrDr = IIf(IsDBNull(rsMain.Rows(0).Item("CrDr")), "", rsMain.Rows(0).Item("CrDr"))
            Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
            Code = IIf(IsDBNull(rsMain.Rows(0).Item("Code")), 0, rsMain.Rows(0).Item("Code"))
            ChannelName = IIf(IsDBNull(rsMain.Rows(0).Item("ChannelName")), "", rsMain.Rows(0).Item("ChannelName"))
            TerminalType = IIf(IsDBNull(rsMain.Rows(0).Item("TerminalType")), "", rsMain.Rows(0).Item("TerminalType"))
            Descr = IIf(IsDBNull(rsMain.Rows(0).Item("Descr")), "", rsMain.Rows(0).Item("Descr"))
            CardNo = IIf(IsDBNull(rsMain.Rows(0).Item("CardNo")), "", rsMain.Rows(0).Item("CardNo"))
            mvarActionCode = IIf(IsDBNull(rsMain.Rows(0).Item("ActionCode")), 0, rsMain.Rows(0).Item("ActionCode"))
            mvarMsgIDCode = IIf(IsDBNull(rsMain.Rows(0).Item("MsgIDCode")), 0, rsMain.Rows(0).Item("MsgIDCode"))
            mvarTrnOption = IIf(IsDBNull(rsMain.Rows(0).Item("TrnOption")), 0, rsMain.Rows(0).Item("TrnOption"))
            mvarRetrievalRefNo = IIf(IsDBNull(rsMain.Rows(0).Item("RetrievalRefNo")), "", rsMain.Rows(0).Item("RetrievalRefNo"))
            mvarCardTrnFileAuto = IIf(IsDBNull(rsMain.Rows(0).Item("CardTrnFileAuto")), 0, rsMain.Rows(0).Item("CardTrnFileAuto"))
            mvarTrnMode = IIf(IsDBNull(rsMain.Rows(0).Item("TrnMode")), 0, rsMain.Rows(0).Item("TrnMode"))
        End With
    End Sub
    ''' <summary>
    ''' Copies every property into row 0 only. After an add, the new row is inserted at row 0
    ''' and receives these values. With no rows, nothing is copied.
    ''' </summary>
    Private Sub FillRs()
        If rsMain.Rows.Count > 0 Then
            dr = rsMain.Rows(0)
            dr.Item("TrnDate") = mvarTrnDate
            dr.Item("Auto") = mvarAuto
            dr.Item("AuditSrNo") = mvarAuditSrNo
            dr.Item("RetrievalRefNo") = mvarRetrievalRefNo
            dr.Item("TerminalType") = mvarTerminalType
            dr.Item("Status") = mvarStatus
            dr.Item("BusinessDate") = mvarBusinessDate
            dr.Item("OurAcType") = mvarOurAcType
            dr.Item("OurAcNo") = mvarOurAcNo
            dr.Item("Acno") = mvarAcno
            dr.Item("CrDr") = mvarCrDr
            dr.Item("Amount") = mvarAmount
            dr.Item("Code") = mvarCode
            dr.Item("ChannelName") = mvarChannelName
            dr.Item("Descr") = mvarDescr
            dr.Item("CardNo") = mvarCardNo
            dr.Item("ActionCode") = mvarActionCode
            dr.Item("MsgIDCode") = mvarMsgIDCode
            dr.Item("TrnOption") = mvarTrnOption
            dr.Item("CardTrnFileAuto") = mvarCardTrnFileAuto
            dr.Item("TrnMode") = mvarTrnMode
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer finds a row. Otherwise it returns the default False,
    ''' and the properties keep whatever values they held before. rsMain is still replaced by the
    ''' empty result, so a later update would find no row 0.
    ''' </summary>
    Public Function GetRecord(ByVal pAuditNo As Double, ByVal MTI As Short) As Boolean
        Try
            Dim db As New dTrnAudit
            rsMain = db.GetRecord(pAuditNo, MTI)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            ' Releases the local data-layer reference once the row has been copied.
            db = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the record by the original STAN, MTI and reference number passed in. It fills the
    ''' properties from row 0 exactly as GetRecord does. The Finally block drops the data-layer
    ''' reference on both the success and the error path.
    ''' </summary>
    Public Function GetRecordForReversal(ByVal OriginalSTAN As Double, ByVal OriginalMTI As Short, ByVal OriginalRefNo As String) As Boolean
        Dim db As dTrnAudit
        GetRecordForReversal = False
        Try
            db = New dTrnAudit
            rsMain = db.GetRecordForReversal(OriginalSTAN, OriginalMTI, OriginalRefNo)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForReversal", g_modName)
        Finally
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as GetRecordForReversal, but it matches on an account number instead of a
    ''' reference number. The result is False when nothing is found.
    ''' </summary>
    Public Function GetRecordForReversalbyACNO(ByVal OriginalSTAN As Double, ByVal OriginalMTI As Short, ByVal OriginalACNO As Double) As Boolean
        Dim db As dTrnAudit
        GetRecordForReversalbyACNO = False
        Try
            db = New dTrnAudit
            rsMain = db.GetRecordForReversalbyACNO(OriginalSTAN, OriginalMTI, OriginalACNO)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForReversal", g_modName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the current properties to the data store and returns the data layer's result. For an
    ''' update, a Get call must have loaded row 0 first, because FillRs overwrites that row. Nothing
    ''' in this method changes UpdateMode, even though it is passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim db As New dTrnAudit
            ' With no table loaded yet, GetRecord(0, 0) replaces rsMain with the data layer's
            ' table. That gives FillRs and the save a table whose columns come from the data layer
            ' rather than an empty one.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Call GetRecord(0, 0)
            End If
            ' The blank row goes in at index 0 because FillRs only writes row 0. Worked example: a
            ' table holding one loaded record becomes two rows. The new row sits at 0 and receives
            ' the properties, while the loaded record moves to index 1, and both rows reach
            ' db.InsertUpdateRecord.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.InsertAt(dr, 0)
            End If
            ' Copies the properties into row 0. If the table has no rows and this is not an
            ' insert, nothing is copied.
            Call FillRs()
            InsertUpdateRecord = db.InsertUpdateRecord(rsMain)
            db = Nothing
            ' Re-reads row 0 after the save, so the properties match whatever that row holds once
            ' the data layer returns.
            Call FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetRecord, this method also guards against the data layer returning Nothing. In that
    ''' case it returns False and leaves rsMain as Nothing.
    ''' </summary>
    Public Function GetRecordByRefNo(ByVal pReferanceNo As Double, ByVal OrgMTI As Long) As Boolean
        Try
            Dim db As New dTrnAudit
            rsMain = db.GetRecordByRefNo(pReferanceNo, OrgMTI)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    Call FillProperties()
                    GetRecordByRefNo = True
                End If
            End If
            db = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Only runs the BusinessCommon constructor. No record is loaded here, so rsMain stays Nothing
    ''' until a Get method or InsertUpdateRecord sets it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try

        Catch
        End Try
    End Sub

End Class
