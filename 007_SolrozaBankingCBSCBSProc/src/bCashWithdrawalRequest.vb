' Holds one cash withdrawal request record as typed properties and moves it between those
' properties and the DataTable rsMain, which the dCashWithdrawalRequest data object loads and
' saves. GetRecord fetches a record by key and copies row 0 into the properties through
' FillProperties. InsertUpdateRecord copies the properties into row 0 through FillRs, passes the
' table to the data object and, on success, reads the row back. Database null and zero or empty
' string are treated as the same value in both directions, so they cannot be told apart after a
' round trip.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bCashWithdrawalRequest
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with each method name to LANVOVEXError, so a rethrown error names the class and
    ''' method it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCashWithdrawalRequest"
    ''' <summary>
    ''' Every load and save uses this table: GetRecord replaces it, FillProperties and FillRs only
    ''' touch its first row, and InsertUpdateRecord sends all of it to the data object.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set only when GetRecord finds no row, to the Trn0551 business message; nothing in this class
    ''' clears it, so an old message can remain after later calls succeed.
    ''' </summary>
    Public strError As String
    Dim mvarAuto As Integer
    Dim mvarBranchcode As Integer
    Dim mvarTrndate As Object
    Dim mvarAcno As Double
    Dim mvarCustno As Integer
    Dim mvarAmount As Decimal
    Dim mvarForDate As Object
    Dim mvarStatus As Short
    Dim mvarSRMSRefNo As String
    Dim mvarOpr As Integer
    Dim mvarEntryNode As Integer
    Dim mvarDailyAuto As Integer
    Dim mvartdbatchnumber As Integer
    Dim mvarDailyTrndate As Object
    ''' <summary>
    ''' Created with the instance and reached through ObjData, so every call on one object goes to
    ''' the same data object.
    ''' </summary>
    Private _ObjData As New Solroza.Banking.CBS.CBSData.dCashWithdrawalRequest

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
            Branchcode = mvarBranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchcode = Value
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

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property Custno() As Integer
        Get
            Custno = mvarCustno
        End Get
        Set(ByVal Value As Integer)
            mvarCustno = Value
        End Set
    End Property


  Public Property Amount() As Decimal
    Get
      Amount = mvarAmount
    End Get
    Set(ByVal Value As Decimal)
      mvarAmount = Value
    End Set
  End Property


    Public Property ForDate() As Object
        Get
            ForDate = mvarForDate
        End Get
        Set(ByVal Value As Object)
            mvarForDate = Value
        End Set
    End Property

    Public Property status() As Short
        Get
            status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property SRMSRefNo() As String
        Get
            SRMSRefNo = mvarSRMSRefNo
        End Get
        Set(ByVal Value As String)
            mvarSRMSRefNo = Value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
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

    Public Property tdbatchnumber() As Integer
        Get
            tdbatchnumber = mvartdbatchnumber
        End Get
        Set(ByVal Value As Integer)
            mvartdbatchnumber = Value
        End Set
    End Property

    Public Property DailyTrndate() As Object
        Get
            DailyTrndate = mvarDailyTrndate
        End Get
        Set(ByVal Value As Object)
            mvarDailyTrndate = Value
        End Set
    End Property

    Private ReadOnly Property ObjData() As Solroza.Banking.CBS.CBSData.dCashWithdrawalRequest
        Get
            Return _ObjData
        End Get
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0, or into an empty string for
    ''' SRMSRefNo, while the three date columns go through GetDateForDB. It does nothing when rsMain
    ''' is Nothing. Rows(0) is read before Try, so an empty table throws here without the
    ''' LANVOVEXError wrap; GetRecord checks the row count before calling it.
    ''' </summary>
    Private Sub FillProperties()
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    ' Values convert at run time under Option Strict Off. A value that does not
                    ' fit the property type throws, and the error is rethrown through LANVOVEXError.
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    Branchcode = IIf(IsDBNull(.Item("Branchcode")), 0, .Item("Branchcode"))
                    Trndate = GetDateForDB(.Item("Trndate"))
                    Acno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                    Custno = IIf(IsDBNull(.Item("Custno")), 0, .Item("Custno"))
                    Amount = IIf(IsDBNull(.Item("Amount")), 0, .Item("Amount"))
                    ForDate = GetDateForDB(.Item("ForDate"))
                    status = IIf(IsDBNull(.Item("status")), 0, .Item("status"))
                    SRMSRefNo = IIf(IsDBNull(.Item("SRMSRefNo")), "", .Item("SRMSRefNo"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                    DailyAuto = IIf(IsDBNull(.Item("DailyAuto")), 0, .Item("DailyAuto"))
                    tdbatchnumber = IIf(IsDBNull(.Item("tdbatchnumber")), 0, .Item("tdbatchnumber"))
                    DailyTrndate = GetDateForDB(.Item("DailyTrndate"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reverses FillProperties by turning every numeric 0 and an empty SRMSRefNo into DBNull. For
    ''' example, Amount 0 is stored as DBNull and FillProperties reads it back as 0. Row 0 must
    ''' already exist; otherwise Rows(0) throws and the error is rethrown.
    ''' </summary>
    Private Sub FillRs()
        Try
      With rsMain.Rows(0)
        .Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
        .Item("Branchcode") = IIf(Branchcode = 0, DBNull.Value, Branchcode)
        .Item("Trndate") = GetDateForDB(Trndate)
        .Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
        .Item("Custno") = IIf(Custno = 0, DBNull.Value, Custno)
        .Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
        .Item("ForDate") = GetDateForDB(ForDate)
        .Item("status") = IIf(status = 0, DBNull.Value, status)
        .Item("SRMSRefNo") = IIf(SRMSRefNo = "", DBNull.Value, SRMSRefNo)
        .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
        .Item("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
        .Item("tdbatchnumber") = IIf(tdbatchnumber = 0, DBNull.Value, tdbatchnumber)
          .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
          .Item("DailyTrndate") = GetDateForDB(DailyTrndate)
      End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' rsMain is replaced before the check. After a miss it holds whatever the data object
    ''' returned, Nothing or an empty table, the properties keep their earlier values, and the
    ''' method returns False.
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
    ''' For Insert, it loads key 0 so that rsMain holds the table returned for that key, then adds a
    ''' new row; FillRs writes row 0, which is that new row when the load returned an empty table.
    ''' For other modes, rsMain must already hold a row from GetRecord; if it is Nothing, an empty
    ''' table is made and FillRs fails. Only a True result refreshes the properties.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpDateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpDateMode = EnumClass.DataUpdateEnum.Insert Then
                ' A miss here also sets strError, even though the insert continues.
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
    ''' <summary>
    ''' Returns the data layer's list as it comes. Errors are rethrown through LANVOVEXError instead of
    ''' giving Nothing.
    ''' </summary>
    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            GetList = ObjData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

End Class
