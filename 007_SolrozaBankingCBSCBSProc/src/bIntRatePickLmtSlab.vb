' Loads, saves and looks up limit slab records for interest rate picking, mapping one row's
' columns to numeric and string properties. GetRecord fetches by primary key through
' dIntRatePickLmtSlab and copies row 0 into the properties. InsertUpdateRecord writes the
' properties into row 0 of the kept table, loading a table by PKLmtSlab when none is held, and
' saves it. The three lookups call GetLimitForCode with different search bases, and InsertByRs
' saves a caller-supplied table.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bIntRatePickLmtSlab
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntRatePickLmtSlab"
    Private mvarAuto As Integer
    Private mvarSlabFrom As Decimal
    Private mvarSlabTo As Decimal
    Private mvarFKSlab As String
    Private mvarPKLmtSlab As String
    Private rsMain As DataTable
    Private dr As DataRow

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Backs the column named Auto; the property name differs from the column name.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property SlabFrom() As Decimal
        Get
            SlabFrom = mvarSlabFrom
        End Get
        Set(ByVal Value As Decimal)
            mvarSlabFrom = Value
        End Set
    End Property

    Public Property SlabTo() As Decimal
        Get
            SlabTo = mvarSlabTo
        End Get
        Set(ByVal Value As Decimal)
            mvarSlabTo = Value
        End Set
    End Property

    Public Property FKSlab() As String
        Get
            FKSlab = mvarFKSlab
        End Get
        Set(ByVal Value As String)
            mvarFKSlab = Value
        End Set
    End Property

    Public Property PKLmtSlab() As String
        Get
            PKLmtSlab = mvarPKLmtSlab
        End Get
        Set(ByVal Value As String)
            mvarPKLmtSlab = Value
        End Set
    End Property

    Private Sub FillProperties()
        Const cProcName As String = "FillProperties"
        Try
            ' Numeric columns read DBNull as 0, and string columns read it as an empty string.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            SlabFrom = IIf(IsDBNull(rsMain.Rows(0)("SlabFrom")), 0, rsMain.Rows(0)("SlabFrom"))
            SlabTo = IIf(IsDBNull(rsMain.Rows(0)("SlabTo")), 0, rsMain.Rows(0)("SlabTo"))
            FKSlab = IIf(IsDBNull(rsMain.Rows(0)("FKSlab")), "", rsMain.Rows(0)("FKSlab"))
            PKLmtSlab = IIf(IsDBNull(rsMain.Rows(0)("PKLmtSlab")), "", rsMain.Rows(0)("PKLmtSlab"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' This always targets row 0, which InsertUpdateRecord makes sure exists before calling here.
    ''' </summary>
    Private Sub FillRs()
        Const cProcName As String = "FillRs"
        Try
            dr = rsMain.Rows(0)

            ' Zero is written as DBNull for numbers too, so a slab bound of 0 is stored as NULL.
            ' For example, SlabFrom 0 saves NULL and reloads as 0, while SlabFrom 500 saves and
            ' reloads as 500.
            dr("Auto") = IIf(Auto_Renamed = 0, System.DBNull.Value, Auto_Renamed)
            dr("SlabFrom") = IIf(SlabFrom = 0, System.DBNull.Value, SlabFrom)
            dr("SlabTo") = IIf(SlabTo = 0, System.DBNull.Value, SlabTo)
            dr("FKSlab") = IIf(FKSlab = "", System.DBNull.Value, FKSlab)
            dr("PKLmtSlab") = IIf(PKLmtSlab = "", System.DBNull.Value, PKLmtSlab)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByRef PrimKey As String) As Boolean
        Const cProcName As String = "GetRecord"
        Dim obj As dIntRatePickLmtSlab
        Try
            obj = New dIntRatePickLmtSlab
            rsMain = obj.GetRecord(PrimKey)

            ' Any nonzero count loads row 0 only; further rows for the key are not read.
            If rsMain.Rows.Count <> 0 Then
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
        Dim obj As dIntRatePickLmtSlab
        Try
            obj = New dIntRatePickLmtSlab

            ' A table is loaded when nothing has been loaded yet, and a row is added when it holds
            ' none. Row 0 of that table is overwritten whatever UpdateMode holds.
            If rsMain Is Nothing Then
                ' When a table is already held, from GetRecord or a previous save, it is used as
                ' is, so the row written is the one loaded earlier, whatever PKLmtSlab now holds.
                rsMain = obj.GetRecord(PKLmtSlab)
            End If
            ' Covers both a fetch that found nothing for the key and an empty table kept from a
            ' GetRecord that returned False.
            If rsMain.Rows.Count = 0 Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            FillRs()

            ' The properties are not refreshed from the row after saving.
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)

            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function
    Public Function GetLimitForSlab(ByVal pSlabCode As String) As DataTable
        Const cProcName As String = "GetLimitForSlab"
        Dim obj As dIntRatePickLmtSlab
        Dim rstData As DataTable
        Try
            obj = New dIntRatePickLmtSlab
            ' Common-code search; the full-key and basic-key lookups below differ only in the
            ' basis passed.
            rstData = obj.GetLimitForCode(pSlabCode, SearchBasisEnum.FETCH_BY_COMMONCODE)
            GetLimitForSlab = rstData
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
            ' Releasing the local leaves the returned table intact.
            rstData = Nothing
        End Try
    End Function
    Public Function GetLimitByFullKey(ByVal pFullKey As String) As DataTable
        Const cProcName As String = "GetLimitByFullKey"
        Dim obj As dIntRatePickLmtSlab
        Dim rstData As DataTable
        Try
            obj = New dIntRatePickLmtSlab
            rstData = obj.GetLimitForCode(pFullKey, SearchBasisEnum.FETCH_BY_FULLKEY)
            GetLimitByFullKey = rstData
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
            rstData = Nothing
        End Try
    End Function

    Public Function GetLimitByBasicKey(ByVal pBasicKey As String) As DataTable
        Const cProcName As String = "GetLimitByBasicKey"
        Dim obj As dIntRatePickLmtSlab
        Dim rstData As DataTable
        Try
            obj = New dIntRatePickLmtSlab
            rstData = obj.GetLimitForCode(pBasicKey, SearchBasisEnum.FETCH_BY_BASICKEY)
            GetLimitByBasicKey = rstData
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
            rstData = Nothing
        End Try
    End Function
    Public Function InsertByRs(ByRef UpdateMode As DataUpdateEnum, ByRef pRS As DataTable) As Boolean
        Const cProcName As String = "InsertByRs"

        Dim obj As dIntRatePickLmtSlab
        Dim rstData As DataTable
        Try
            obj = New dIntRatePickLmtSlab
            ' A fetch with the key "-1" supplies the second table for CopyUIRsToDBRs; pRS itself
            ' is what gets saved.
            rstData = obj.GetRecord("-1")

            CopyUIRsToDBRs(pRS, rstData)

            InsertByRs = obj.InsertUpdateRecord(pRS)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
            rstData = Nothing
        End Try
    End Function
End Class
