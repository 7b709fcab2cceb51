' Holds one direct-charges entry row: account number, amount, charge type, branch, daily serial,
' transaction date, status, reference charge number, tax pattern, tax type and tax amount, plus
' action and sub codes. Both lookups, by Auto or by daily serial, branch and date, go through a
' single dTrnDirectChargesEntry kept for the object's lifetime. Each lookup stores the result in
' rsMain and copies row 0 into the backing fields. InsertUpdateRecord writes the fields back into
' row 0 of rsMain and sends the table to the data layer, so an update depends on an earlier
' successful GetRecord. A failed lookup returns False and leaves a not-found business message in
' ErrorStr.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData


Public Class bTrnDirectChargesEntry : Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnDirectChargesEntry"
    'local variable to hold the result from CBS Data layer call
    Private rsMain As DataTable

    'local variables to hold property values
    Private mvarAuto As Integer
    Private mvarAcNo As Double
    Private mvarAmount As Double
    Private mvarChargesType As Integer
    Private mvarBranchCode As Integer
    Private mvarDailyAuto As Integer
    ''' <summary>
    ''' Kept as Object and converted with GetDateFromDB when loaded and GetDateForDB when saved.
    ''' </summary>
    Private mvarTrnDate As Object 'DateTime
    Private mvarStatus As Short
    Private mvarRefChargesNo As Integer
    Private mvarstaxPattern As Short
    Private mvarstaxType As Short
    Private mvarStaxAmt As Decimal

    Private mvarActionCode As Short
    Private mvarSubCode As Short

    'Data Object
    Private __objData As New dTrnDirectChargesEntry
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '// holds the BO error string
    Public ErrorStr As String
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private ReadOnly Property objData() As dTrnDirectChargesEntry
        Get
            ' Every lookup and save in this class goes through this one data object, which is
            ' created with the instance.
            objData = __objData
        End Get
    End Property
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
    Public Property ChargesType() As Integer
        Get
            ChargesType = mvarChargesType
        End Get
        Set(ByVal Value As Integer)
            mvarChargesType = Value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Public Property Amount() As Double
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Double)
            mvarAmount = Value
        End Set
    End Property
    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property TrnDate() As Object 'DateTime
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property
    Public Property RefChargesNo() As Integer
        Get
            RefChargesNo = mvarRefChargesNo
        End Get
        Set(ByVal Value As Integer)
            mvarRefChargesNo = Value
        End Set
    End Property
    Public Property staxPattern() As Short
        Get
            staxPattern = mvarstaxPattern
        End Get
        Set(ByVal Value As Short)
            mvarstaxPattern = Value
        End Set
    End Property
    Public Property StaxAmt() As Decimal
        Get
            StaxAmt = mvarStaxAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarStaxAmt = Value
        End Set
    End Property
    Public Property staxType() As Short
        Get
            staxType = mvarstaxType
        End Get
        Set(ByVal Value As Short)
            mvarstaxType = Value
        End Set
    End Property

    Public Property ActionCode() As Short
        Get
            ActionCode = mvarActionCode
        End Get
        Set(ByVal Value As Short)
            mvarActionCode = Value
        End Set
    End Property

    Public Property Subcode() As Short
        Get
            Subcode = mvarSubCode
        End Get
        Set(ByVal Value As Short)
            mvarSubCode = Value
        End Set
    End Property
    Private Sub FillProperties()
        Try
            ' A missing or empty table is a silent no-op, so the backing fields keep their earlier
            ' values.
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub
    Private Sub FillProperties(ByVal dr As DataRow)

        Try

            If IsNothing(dr) Then Exit Sub

            ' Under Option Strict Off these are late-bound conversions, so a DBNull in any column
            ' throws and is rethrown through LANVOVEXError.
            mvarAuto = dr.Item("Auto")
            mvarAcNo = dr.Item("AcNo")
            mvarDailyAuto = dr.Item("DailyAuto")
            mvarAmount = CDbl(dr.Item("Amount"))
            mvarChargesType = dr.Item("ChargesType")
            mvarBranchCode = dr.Item("BranchCode")
            ' Status is converted with CInt, then narrowed into the Short field by the assignment;
            ' a value outside the Short range throws.
            mvarStatus = CInt(dr.Item("Status"))
            ' The stored date goes through GetDateFromDB, so TrnDate holds whatever that helper
            ' returns rather than the raw column value.
            mvarTrnDate = GetDateFromDB(dr.Item("TrnDate"))
            mvarRefChargesNo = dr.Item("RefChargesNo")
            mvarstaxPattern = dr.Item("staxPattern")
            mvarstaxType = dr.Item("staxType")
            mvarStaxAmt = dr.Item("StaxAmt")
            mvarActionCode = dr.Item("ActionCode")
            mvarSubCode = dr.Item("SubCode")

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub
    Private Sub FillRs()

        Try
            'If recordset is nothing then exit
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillRs(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Auto is never written back. On update, the loaded row keeps its key; on insert, the new
    ''' row's Auto stays as the table gives it.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)

        Try
            'If recordset is nothing then exit
            If IsNothing(dr) Then Exit Sub

            dr.Item("AcNo") = mvarAcNo
            dr.Item("Amount") = mvarAmount
            dr.Item("DailyAuto") = mvarDailyAuto
            dr.Item("BranchCode") = mvarBranchCode
            dr.Item("ChargesType") = mvarChargesType
            dr.Item("Status") = mvarStatus
            dr.Item("TrnDate") = GetDateForDB(mvarTrnDate)
            dr.Item("RefChargesNo") = mvarRefChargesNo
            dr.Item("staxPattern") = mvarstaxPattern
            dr.Item("staxType") = mvarstaxType
            dr.Item("StaxAmt") = mvarStaxAmt
            ' ActionCode and SubCode are written through their properties rather than the fields;
            ' both return the same backing values.
            dr.Item("ActionCode") = ActionCode
            dr.Item("SubCode") = Subcode
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub
    Public Function GetRecord(ByVal pAutoNo As Long) As Boolean

        Dim bAns As Boolean = False
        Try

            rsMain = objData.GetRecord(pAutoNo)

            ' A Nothing result and an empty table are treated alike: ErrorStr gets the Trn0551
            ' business message and the method returns False. rsMain keeps whatever the data layer
            ' returned.
            If IsNothing(rsMain) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            If rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            bAns = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

        Return bAns


    End Function
    ''' <summary>
    ''' Second lookup, by daily serial, branch and transaction date instead of Auto. On success it
    ''' fills the same fields, and on failure it sets the same message as the Auto lookup.
    ''' </summary>
    Public Function GetRecord(ByVal pDailyAuto As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As DateTime) As Boolean

        Dim bAns As Boolean = False
        Try

            rsMain = objData.GetRecord(pDailyAuto, pBranchCode, pTrnDate)

            If IsNothing(rsMain) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            If rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            bAns = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

        Return bAns

    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Try
            ' A new table has no rows, so an update without an earlier GetRecord makes FillRs
            ' write nothing, and an empty table goes to the data layer.
            If IsNothing(rsMain) Then rsMain = New DataTable

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Looking up key 0 gives a table with the data layer's columns to add the new row
                ' to. FillRs fills Rows(0), so the added row is the one written only when this
                ' lookup returns no rows. The empty lookup also leaves the Trn0551 message in
                ' ErrorStr.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()

            ' The data layer's Boolean result is returned directly.
            Return objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


End Class
