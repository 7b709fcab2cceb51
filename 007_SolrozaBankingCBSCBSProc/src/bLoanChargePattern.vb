' Holds one loan charge pattern (serial number, account type, instalment range and percentage) in
' properties and moves it to and from row zero of a shared DataTable. GetRecord loads the row
' matching SrNo and the current AcType through dLoanChargePattern. InsertUpdateRecord loads that
' row again or puts a new blank row first, copies the properties in, saves the table through
' dTBACBSBalance and reads the row back. AcType must be set before either call, because the lookup
' filters on it. Errors are wrapped with LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bLoanChargePattern
    Inherits BusinessCommon

    Private mvarAuto As Integer
    Private mvarSrNo As Integer
    Private mvarAcType As Short
    Private mvarFromInst As Short
    Private mvarToInst As Short
    Private mvarPercentage As Decimal

    ''' <summary>
    ''' Only row zero of this table is ever read or written.
    ''' </summary>
    Private rsMain As DataTable

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLoanChargePattern"

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal Value As Integer)
            mvarSrNo = Value
        End Set
    End Property

    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Short)
            mvarAcType = Value
        End Set
    End Property

    Public Property FromInst() As Short
        Get
            FromInst = mvarFromInst
        End Get
        Set(ByVal Value As Short)
            mvarFromInst = Value
        End Set
    End Property

    Public Property ToInst() As Short
        Get
            ToInst = mvarToInst
        End Get
        Set(ByVal Value As Short)
            mvarToInst = Value
        End Set
    End Property
    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
        End Set
    End Property

    Private Sub FillProperties()
        With rsMain
            ' Each null column becomes 0. Row zero must exist, or Rows(0) raises an error.
            Me.Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
            Me.SrNo = IIf(IsDBNull(.Rows(0)("SrNo")), 0, .Rows(0)("SrNo"))
            Me.AcType = IIf(IsDBNull(.Rows(0)("AcType")), 0, .Rows(0)("AcType"))
            Me.FromInst = IIf(IsDBNull(.Rows(0)("FromInst")), 0, .Rows(0)("FromInst"))
            Me.ToInst = IIf(IsDBNull(.Rows(0)("ToInst")), 0, .Rows(0)("ToInst"))
            Me.Percentage = IIf(IsDBNull(.Rows(0)("Percentage")), 0, .Rows(0)("Percentage"))
        End With
    End Sub

    Private Sub FillRs()
        With rsMain
            ' Auto is not copied into the row, so its value comes from the table and returns to
            ' the property through FillProperties.
            .Rows(0)("SrNo") = Me.SrNo
            .Rows(0)("AcType") = Me.AcType
            .Rows(0)("FromInst") = Me.FromInst
            .Rows(0)("ToInst") = Me.ToInst
            .Rows(0)("Percentage") = Me.Percentage

        End With
    End Sub

    Public Function GetRecord(Optional ByVal mSrNo As Int16 = 0, Optional ByVal mFillProperties As Boolean = True) As Boolean

        Dim obj As dLoanChargePattern
        Dim sSql As String = ""
        Try
            obj = New dLoanChargePattern()
            ' For example, SrNo 3 and AcType 5 add " where srno = 3 and AcType = 5" to the select
            ' text. When mSrNo is 0, no query is built and an empty string is passed on.
            If Not mSrNo = 0 Then sSql = dbHelper.GetSelectQuery("LoanChargePattern") & " where srno = " & mSrNo & " and AcType = " & Me.AcType


            rsMain = obj.GetRecord(sSql)
            ' Any row count other than zero converts to True.
            If rsMain.Rows.Count Then
                If mFillProperties Then FillProperties()
                GetRecord = True
            Else
                GetRecord = False
                Exit Function
            End If

            obj = Nothing

        Catch ex As Exception
            obj = Nothing
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Try
            Dim obj As dTBACBSBalance = New dTBACBSBalance()
            Dim blnTemp As Boolean

            If rsMain Is Nothing Then rsMain = New DataTable

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' The lookup result is ignored here. Inserting the blank row at index 0 makes
                ' FillRs and FillProperties work on the new row, not on a matching row that
                ' already exists.
                Me.GetRecord(SrNo, False)

                Dim dr As DataRow = rsMain.NewRow()
                rsMain.Rows.InsertAt(dr, 0)
            Else
                ' FillRs needs row zero, so an update with no matching row raises an error.
                Me.GetRecord(SrNo, False)
            End If

            FillRs()

            blnTemp = obj.InsertUpdateRecord(rsMain)

            ' Copies the saved row back, so Auto shows whatever the save left in the row.
            FillProperties()

            obj = Nothing
            InsertUpdateRecord = blnTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Private Function CalculateChargesForLoan() As Decimal
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateChargesForLoan", gModuleName)
        End Try
    End Function
End Class
