' Holds one late-interest log row as typed properties and moves it to and from a DataTable
' supplied by dLateIntLog. GetRecord loads rsMain and copies its first row into the properties
' through FillProperties; InsertUpdateRecord copies the properties back with FillRs, passes the
' table to the data layer to save, then reloads the properties from the same row. Numeric zeros
' are written as DBNull and DBNull is read back as zero, so a stored zero and a stored null cannot
' be told apart. An update works on the row loaded by an earlier GetRecord on the same instance.
Option Explicit On
Imports Solroza.Banking.CBS.CBSData


Public Class bLateIntLog
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLateIntLog"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarTrnDate As Object
    Private mvarAcNo As Double
    Private mvarIntRate As Decimal
    Private mvarInstallmentNo As Short
    Private mvarPrincipleDue As Decimal
    Private mvarInterestDue As Decimal
    Private mvarPenalInt As Decimal
    Private mvarLateInt As Decimal
    Private mvarStatus As Short
    Private mvarInstDate As Object
    Private mvarLateDays As Short

    ''' <summary>
    ''' Shared by every method here: GetRecord replaces it, FillRs writes into its first row, and it
    ''' stays Nothing until GetRecord has run.
    ''' </summary>
    Private rsMain As DataTable
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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
    Public Property IntRate() As Decimal
        Get
            IntRate = mvarIntRate
        End Get
        Set(ByVal Value As Decimal)
            mvarIntRate = Value
        End Set
    End Property
    Public Property InstallmentNo() As Short
        Get
            InstallmentNo = mvarInstallmentNo
        End Get
        Set(ByVal Value As Short)
            mvarInstallmentNo = Value
        End Set
    End Property
    Public Property PrincipleDue() As Decimal
        Get
            PrincipleDue = mvarPrincipleDue
        End Get
        Set(ByVal Value As Decimal)
            mvarPrincipleDue = Value
        End Set
    End Property
    Public Property InterestDue() As Decimal
        Get
            InterestDue = mvarInterestDue
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestDue = Value
        End Set
    End Property
    Public Property PenalInt() As Decimal
        Get
            PenalInt = mvarPenalInt
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalInt = Value
        End Set
    End Property
    Public Property LateInt() As Decimal
        Get
            LateInt = mvarLateInt
        End Get
        Set(ByVal Value As Decimal)
            mvarLateInt = Value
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
    Public Property InstDate() As Object
        Get
            InstDate = mvarInstDate
        End Get
        Set(ByVal Value As Object)
            mvarInstDate = Value
        End Set
    End Property
    Public Property LateDays() As Short
        Get
            LateDays = mvarLateDays
        End Get
        Set(ByVal Value As Short)
            mvarLateDays = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads only Rows(0), so the caller must make sure the table has at least one row. DBNull
    ''' numbers become 0, while DBNull dates stay DBNull so the date properties can hold "no date".
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
            BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
            TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), System.DBNull.Value, .Rows(0)("TrnDate"))
            AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
            IntRate = IIf(IsDBNull(.Rows(0)("IntRate")), 0, .Rows(0)("IntRate"))
            InstallmentNo = IIf(IsDBNull(.Rows(0)("InstallmentNo")), 0, .Rows(0)("InstallmentNo"))
            PrincipleDue = IIf(IsDBNull(.Rows(0)("PrincipleDue")), 0, .Rows(0)("PrincipleDue"))
            InterestDue = IIf(IsDBNull(.Rows(0)("InterestDue")), 0, .Rows(0)("InterestDue"))
            PenalInt = IIf(IsDBNull(.Rows(0)("PenalInt")), 0, .Rows(0)("PenalInt"))
            LateInt = IIf(IsDBNull(.Rows(0)("LateInt")), 0, .Rows(0)("LateInt"))
            Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            InstDate = IIf(IsDBNull(.Rows(0)("InstDate")), System.DBNull.Value, .Rows(0)("InstDate"))
            LateDays = IIf(IsDBNull(.Rows(0)("LateDays")), 0, .Rows(0)("LateDays"))
        End With
    End Sub

    ''' <summary>
    ''' Writes the properties into Rows(0). Auto is never written, so the key column keeps whatever
    ''' the loaded or new row already had. A zero value is stored as NULL: LateDays = 0 is saved as
    ''' DBNull and reads back as 0. The two dates are written as they stand, so DBNull passes
    ''' straight through.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            .Rows(0)("TrnDate") = TrnDate
            .Rows(0)("AcNo") = IIf(AcNo = 0, System.DBNull.Value, AcNo)
            .Rows(0)("IntRate") = IIf(IntRate = 0, System.DBNull.Value, IntRate)
            .Rows(0)("InstallmentNo") = IIf(InstallmentNo = 0, System.DBNull.Value, InstallmentNo)
            .Rows(0)("PrincipleDue") = IIf(PrincipleDue = 0, System.DBNull.Value, PrincipleDue)
            .Rows(0)("InterestDue") = IIf(InterestDue = 0, System.DBNull.Value, InterestDue)
            .Rows(0)("PenalInt") = IIf(PenalInt = 0, System.DBNull.Value, PenalInt)
            .Rows(0)("LateInt") = IIf(LateInt = 0, System.DBNull.Value, LateInt)
            .Rows(0)("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            .Rows(0)("InstDate") = InstDate
            .Rows(0)("LateDays") = IIf(LateDays = 0, System.DBNull.Value, LateDays)
        End With
    End Sub
    ''' <summary>
    ''' strsql is passed to the data layer with mAuto. A failed read raises the error to the
    ''' caller; a missing row returns False.
    ''' </summary>
    Public Function GetRecord(ByVal mAuto As Integer, Optional ByVal strsql As String = "") As Boolean
        Dim mvarBusObj As dLateIntLog

        Try
            mvarBusObj = New dLateIntLog
            rsMain = mvarBusObj.GetRecord(mAuto, strsql)
            ' On an empty result the properties keep their earlier values and the function returns
            ' the Boolean default, False.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True

            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", g_modName)
        Finally
            mvarBusObj = Nothing
        End Try
    End Function


    ''' <summary>
    ''' UpdateMode is only compared, never changed. Any other mode saves the row already held in
    ''' rsMain.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim mvarBusObj As dLateIntLog
        Dim blnReturn As Boolean
        Dim mRow As DataRow

        Try
            mvarBusObj = New dLateIntLog
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The "where 1=2" filter returns no rows but gives the table its column layout.
                ' GetRecord therefore returns False and does not call FillProperties, so the
                ' current property values survive and are written into the new row.
                GetRecord(Auto_Renamed, dbHelper.GetSelectQuery("lateintlog") & " where 1=2")
                'Add new row..
                mRow = rsMain.NewRow
                rsMain.Rows.Add(mRow)
            End If
            FillRs()
            blnReturn = mvarBusObj.InsertUpdateRecord(rsMain)
            ' Reloads the properties from the saved row, so any values the data layer wrote back
            ' into it, such as a generated Auto, show up in the properties.
            FillProperties()
            mvarBusObj = Nothing
            Return blnReturn
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", g_modName)
        Finally
            mvarBusObj = Nothing
        End Try
    End Function

End Class
