' Loads and saves the default rate record for one account and rate type, and holds its four
' columns as properties. GetRecord fetches a table through dIntRateMasterDefault and copies row 0
' into the properties. InsertUpdateRecord copies the properties back into row 0 of the kept table,
' passes the table to the data layer and refreshes the properties when the save succeeds. The
' table in rsMain is shared state between these calls, so an update edits whatever row the last
' GetRecord loaded. Dispose clears and releases that table.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bIntRateMasterDefault
    Inherits BusinessCommon
    Implements IDisposable

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntRateMasterDefault"

    Private disposed As Boolean
    Private mvarAcno As Double
    Private mvarRateType As Short
    Private mvarDefRate As Decimal
    Private mvarNewRate As Decimal
    Private rsMain As DataTable
    Private dr As DataRow

    Public Sub New()
        MyBase.New()
        disposed = False
    End Sub

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property RateType() As Short
        Get
            RateType = mvarRateType
        End Get
        Set(ByVal Value As Short)
            mvarRateType = Value
        End Set
    End Property

    Public Property DefRate() As Decimal
        Get
            DefRate = mvarDefRate
        End Get
        Set(ByVal Value As Decimal)
            mvarDefRate = Value
        End Set
    End Property

    Public Property NewRate() As Decimal
        Get
            NewRate = mvarNewRate
        End Get
        Set(ByVal Value As Decimal)
            mvarNewRate = Value
        End Set
    End Property

    Private Sub FillProperties()
        Const cProcName As String = "FillProperties"
        Try
            ' Each column read turns DBNull into 0, so callers cannot tell a missing value from a
            ' real zero. With Option Strict Off, the Object result converts implicitly to each
            ' property's type.
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            RateType = IIf(IsDBNull(rsMain.Rows(0)("RateType")), 0, rsMain.Rows(0)("RateType"))
            DefRate = IIf(IsDBNull(rsMain.Rows(0)("DefRate")), 0, rsMain.Rows(0)("DefRate"))
            NewRate = IIf(IsDBNull(rsMain.Rows(0)("NewRate")), 0, rsMain.Rows(0)("NewRate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Const cProcName As String = "FillRs"
        Try
            ' This always writes row 0, so the table must hold at least one row;
            ' InsertUpdateRecord makes sure of that before calling here.
            dr = rsMain.Rows(0)
            dr("Acno") = Acno
            dr("RateType") = RateType
            dr("DefRate") = DefRate
            dr("NewRate") = NewRate
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal dblAcNo As Double, ByVal intRateTp As InterestRateTypeEnum) As Boolean
        Const cProcName As String = "GetRecord"
        Dim obj As dIntRateMasterDefault
        Try
            obj = New dIntRateMasterDefault
            rsMain = obj.GetRecord(dblAcNo, intRateTp)

            ' An empty result returns False and leaves the properties as they were, but rsMain
            ' still holds the empty table, which InsertUpdateRecord later checks.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const cProcName As String = "InsertUpdateRecord"
        Dim obj As dIntRateMasterDefault
        Try
            obj = New dIntRateMasterDefault

            ' When no table is loaded, or in Insert mode, the fetch for account 0 is used only for
            ' its column layout: its rows are cleared and one blank row is added.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = obj.GetRecord(0, InterestRateTypeEnum.InterestRate)
                rsMain.Rows.Clear()
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)

            End If

            ' Example: GetRecord found no row for the account, so rsMain is empty. An Update call
            ' then adds a row and switches the ByRef UpdateMode to Insert, and the caller sees
            ' that change after return.
            If rsMain IsNot Nothing AndAlso UpdateMode = DataUpdateEnum.Update AndAlso rsMain.Rows.Count = 0 Then
                UpdateMode = DataUpdateEnum.Insert
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            FillRs()

            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)

            obj = Nothing
            If InsertUpdateRecord Then
                ' On success the properties are reloaded from the saved row, so they match the row
                ' as it stands after the save.
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated Dispose calls return at once.
        If Me.disposed Then
            Return

        End If

        Me.disposed = True

        If (rsMain IsNot Nothing) Then
            If rsMain.Rows.Count <> 0 Then
                rsMain.Rows.Clear()
            End If
            rsMain.Dispose()
        End If

        rsMain = Nothing


    End Sub

End Class
