' Holds one NPA interest master record as typed properties and moves it between those properties
' and row 0 of a DataTable obtained from diNPAIntMaster. GetRecord loads a table by auto number
' and copies its columns into the properties. InsertUpdateRecord copies the properties back into
' row 0, hands the whole table to the data class to save, and reloads the properties on success.
' The field rsMain carries the table between these calls, so an update works on whatever table the
' last GetRecord or insert left behind. Nulls become zero, an empty string or Date.MinValue on the
' way in, and most of those defaults turn back into DBNull on the way out.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class biNPAIntMaster
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Private Const g_modName As String = "biNPAIntMaster"
    Private mvarAuto As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarApplyDate As Date 'local copy
    Private mvarIntNature As Short 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarEffDate As Date 'local copy
    Private mvarAmountRec As Decimal 'local copy
    Private mvarLastDtRec As Date 'local copy
    Private mvarReverseAmount As Decimal 'local copy
    Private mvarReverseDate As Date 'local copy
    Private mvarWaiveAmount As Decimal 'local copy
    Private mvarWaiveDate As Date 'local copy
    Private mvarNetAmount As Decimal 'local copy
    Private mvarParticular As String 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarNormalDate As Date
    ''' <summary>
    ''' Table shared by GetRecord, InsertUpdateRecord, FillProperties and FillRs; only its first row
    ''' is ever read or written.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. rsMain is replaced even when
    ''' the lookup finds nothing.
    ''' </summary>
    Public Function GetRecord( _
            ByVal pAutoNo As Integer _
        ) As Boolean

        Try

            Dim objDbLog As diNPAIntMaster
            objDbLog = New diNPAIntMaster()
            rsMain = objDbLog.GetRecord(pAutoNo, Nothing)
            ' With no rows the properties keep their previous values, and the function returns its
            ' default of False.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            objDbLog = Nothing

        Catch ex As Exception
            ' Any failure, including a data-layer error, is rethrown through LANVOVEXError tagged with
            ' this method and module name.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' UpdateMode is only compared here and is never reassigned.
    ''' </summary>
    Public Function InsertUpdateRecord( _
            ByRef UpdateMode As DataUpdateEnum _
        ) As Boolean

        Try

            Dim objDbLog As diNPAIntMaster
            Dim drM As DataRow
            objDbLog = New diNPAIntMaster()
            ' On an insert, or when no table has been loaded yet, GetRecord(0) overwrites rsMain
            ' with the data layer's result for auto number 0. That gives the table the columns
            ' that FillRs writes, and the New DataTable created just before is discarded by that
            ' call.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            ' FillRs writes into Rows(0), so an insert relies on the table from GetRecord(0)
            ' having no rows. Only then is the row added here the one that gets filled.
            If UpdateMode = DataUpdateEnum.Insert Then
                drM = rsMain.NewRow
                rsMain.Rows.Add(drM)
            End If
            FillRs()
            ' The method's result is whatever the data layer's save returns for the whole table.
            InsertUpdateRecord = objDbLog.InsertUpdateRecord(rsMain)
            objDbLog = Nothing
            ' Reloading from row 0 after a successful save lets the properties show any column the
            ' save changed in that row, including Auto, which FillRs never writes.
            If InsertUpdateRecord = True Then FillProperties()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Copies row 0 into the properties and requires at least one row to be present. Each DBNull is
    ''' mapped to 0, "" or Date.MinValue, and the value is converted to the property type because
    ''' Option Strict is Off. For example, a null ApplyDate becomes Date.MinValue, which FillRs
    ''' later turns back into DBNull.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            AutoNumber = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
            Acno = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
            ApplyDate = IIf(IsDBNull(.Rows(0)("ApplyDate")), Date.MinValue, .Rows(0)("ApplyDate"))
            IntNature = IIf(IsDBNull(.Rows(0)("IntNature")), 0, .Rows(0)("IntNature"))
            Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
            EffDate = IIf(IsDBNull(.Rows(0)("EffDate")), Date.MinValue, .Rows(0)("EffDate"))
            AmountRec = IIf(IsDBNull(.Rows(0)("AmountRec")), 0, .Rows(0)("AmountRec"))
            LastDtRec = IIf(IsDBNull(.Rows(0)("LastDtRec")), Date.MinValue, .Rows(0)("LastDtRec"))
            ReverseAmount = IIf(IsDBNull(.Rows(0)("ReverseAmount")), 0, .Rows(0)("ReverseAmount"))
            ReverseDate = IIf(IsDBNull(.Rows(0)("ReverseDate")), Date.MinValue, .Rows(0)("ReverseDate"))
            WaiveAmount = IIf(IsDBNull(.Rows(0)("WaiveAmount")), 0, .Rows(0)("WaiveAmount"))
            WaiveDate = IIf(IsDBNull(.Rows(0)("WaiveDate")), Date.MinValue, .Rows(0)("WaiveDate"))
            NetAmount = IIf(IsDBNull(.Rows(0)("NetAmount")), 0, .Rows(0)("NetAmount"))
            Particular = IIf(IsDBNull(.Rows(0)("Particular")), "", .Rows(0)("Particular"))
            Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            NormalDate = IIf(IsDBNull(.Rows(0)("NormalDate")), Date.MinValue, .Rows(0)("NormalDate"))
        End With
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 but leaves the Auto column untouched. Amount, AmountRec and
    ''' Status are stored as they are, so a zero is saved as 0. The other numeric columns and every
    ''' date use zero or Date.MinValue to mean null; for instance, WaiveAmount = 0 saves DBNull
    ''' while Amount = 0 saves 0.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0)("AcNo") = IIf(Acno = 0, DBNull.Value, Acno)
            .Rows(0)("ApplyDate") = IIf(ApplyDate = Date.MinValue, DBNull.Value, ApplyDate)
            .Rows(0)("IntNature") = IIf(IntNature = 0, DBNull.Value, IntNature)
            .Rows(0)("Amount") = Amount
            .Rows(0)("EffDate") = IIf(EffDate = Date.MinValue, DBNull.Value, EffDate)
            .Rows(0)("AmountRec") = AmountRec
            .Rows(0)("LastDtRec") = IIf(LastDtRec = Date.MinValue, DBNull.Value, LastDtRec)
            .Rows(0)("ReverseAmount") = IIf(ReverseAmount = 0, DBNull.Value, ReverseAmount)
            .Rows(0)("ReverseDate") = IIf(ReverseDate = Date.MinValue, DBNull.Value, ReverseDate)
            .Rows(0)("WaiveAmount") = IIf(WaiveAmount = 0, DBNull.Value, WaiveAmount)
            .Rows(0)("WaiveDate") = IIf(WaiveDate = Date.MinValue, DBNull.Value, WaiveDate)
            .Rows(0)("NetAmount") = IIf(NetAmount = 0, DBNull.Value, NetAmount)
            ' An empty Particular is stored as DBNull, and FillProperties maps it back to "".
            .Rows(0)("Particular") = IIf(Particular = "", DBNull.Value, Particular)
            .Rows(0)("Status") = Status
            .Rows(0)("NormalDate") = IIf(NormalDate = Date.MinValue, DBNull.Value, NormalDate)
        End With
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Filled from the Auto column on load, but FillRs never writes it, so changing it has no
    ''' effect on what gets saved.
    ''' </summary>
    Public Property AutoNumber() As Integer
        Get
            AutoNumber = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' A value of zero is saved as DBNull, and a null column reads back as zero.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property ApplyDate() As Date
        Get
            ApplyDate = mvarApplyDate
        End Get
        Set(ByVal Value As Date)
            mvarApplyDate = Value
        End Set
    End Property

    Public Property IntNature() As Short
        Get
            IntNature = mvarIntNature
        End Get
        Set(ByVal Value As Short)
            mvarIntNature = Value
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

    Public Property EffDate() As Date
        Get
            EffDate = mvarEffDate
        End Get
        Set(ByVal Value As Date)
            mvarEffDate = Value
        End Set
    End Property

    Public Property AmountRec() As Decimal
        Get
            AmountRec = mvarAmountRec
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountRec = Value
        End Set
    End Property

    Public Property LastDtRec() As Date
        Get
            LastDtRec = mvarLastDtRec
        End Get
        Set(ByVal Value As Date)
            mvarLastDtRec = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero stands for no reversal: it is saved as DBNull and read back as zero.
    ''' </summary>
    Public Property ReverseAmount() As Decimal
        Get
            ReverseAmount = mvarReverseAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarReverseAmount = Value
        End Set
    End Property

    Public Property ReverseDate() As Date
        Get
            ReverseDate = mvarReverseDate
        End Get
        Set(ByVal Value As Date)
            mvarReverseDate = Value
        End Set
    End Property

    Public Property WaiveAmount() As Decimal
        Get
            WaiveAmount = mvarWaiveAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarWaiveAmount = Value
        End Set
    End Property

    Public Property WaiveDate() As Date
        Get
            WaiveDate = mvarWaiveDate
        End Get
        Set(ByVal Value As Date)
            mvarWaiveDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of the other amounts and never computed from them here; zero is saved
    ''' as DBNull.
    ''' </summary>
    Public Property NetAmount() As Decimal
        Get
            NetAmount = mvarNetAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarNetAmount = Value
        End Set
    End Property

    Public Property Particular() As String
        Get
            Particular = mvarParticular
        End Get
        Set(ByVal Value As String)
            mvarParticular = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike IntNature, a zero Status is written as 0 rather than DBNull.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue marks an unset date and is saved as DBNull, the same as the other date
    ''' properties.
    ''' </summary>
    Public Property NormalDate() As Date
        Get
            NormalDate = mvarNormalDate
        End Get
        Set(ByVal Value As Date)
            mvarNormalDate = Value
        End Set
    End Property

#End Region

End Class
