' Loads and saves one branch-and-currency teller limit record through dCurrWiseBranchDtl, and
' keeps the fetched DataTable in rsMain between calls. GetRecord fetches the table and, when it
' has rows, copies the first row into the properties through FillProperties. InsertUpdateRecord
' copies the properties back into a row through FillRs and hands the whole table to the data
' object. An update therefore needs a successful GetRecord first, so that rsMain holds the row to
' change.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Public Class bCurrWiseBranchDtl
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCurrWiseBranchDtl"
    Private mvarBranchCode As Integer
    Private mvarCurrencyCode As String
    Private mvarMinTellerLimit As Decimal
    Private mvarMaxTellerLimit As Decimal
    Private mvarReceivedGLACNO As Double
    Private rsMain As DataTable
    Private dr As DataRow
    Public ErrorStr As String

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property


    Public Property CurrencyCode() As String
        Get
            Return mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property


    Public Property MinTellerLimit() As Decimal
        Get
            Return mvarMinTellerLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMinTellerLimit = Value
        End Set
    End Property


    Public Property MaxTellerLimit() As Decimal
        Get
            Return mvarMaxTellerLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxTellerLimit = Value
        End Set
    End Property


    Public Property ReceivedGLACNO() As Double
        Get
            Return mvarReceivedGLACNO
        End Get
        Set(ByVal Value As Double)
            mvarReceivedGLACNO = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads only the first row of rsMain, so the table must hold at least one row; otherwise
    ''' Rows(0) throws and the error is wrapped. A DBNull column becomes 0, or an empty string for
    ''' CurrencyCode.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                MinTellerLimit = IIf(IsDBNull(.Rows(0).Item("MinTellerLimit")), 0, .Rows(0).Item("MinTellerLimit"))
                MaxTellerLimit = IIf(IsDBNull(.Rows(0).Item("MaxTellerLimit")), 0, .Rows(0).Item("MaxTellerLimit"))
                ReceivedGLACNO = IIf(IsDBNull(.Rows(0).Item("ReceivedGLACNO")), 0, .Rows(0).Item("ReceivedGLACNO"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Always writes into the first row of rsMain. A numeric property equal to its type's default
    ''' counts as unset: a MinTellerLimit of 0 is stored as DBNull, while 500.5 is stored as is.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = Nothing, DBNull.Value, BranchCode)
            ' In Visual Basic, comparing a String to "" is also true for Nothing, so an unset
            ' CurrencyCode is written as an empty string rather than DBNull.
            dr.Item("CurrencyCode") = IIf(CurrencyCode = "", "", CurrencyCode)
            dr.Item("MinTellerLimit") = IIf(MinTellerLimit = Nothing, DBNull.Value, MinTellerLimit)
            dr.Item("MaxTellerLimit") = IIf(MaxTellerLimit = Nothing, DBNull.Value, MaxTellerLimit)
            dr.Item("ReceivedGLACNO") = IIf(ReceivedGLACNO = Nothing, DBNull.Value, ReceivedGLACNO)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pBrCode As Integer, ByVal pCurr As String) As Boolean
        Dim lClearData As dCurrWiseBranchDtl
        Try
            lClearData = New dCurrWiseBranchDtl
            rsMain = lClearData.GetRecord(pBrCode, pCurr, Nothing)

            ' A nonzero row count converts to True. With no rows the properties keep their earlier
            ' values and False is returned.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            lClearData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lClearData As dCurrWiseBranchDtl
        Dim lResult As Boolean
        Try
            lClearData = New dCurrWiseBranchDtl
            ' The key 0, 0 is passed to GetRecord, whose String parameter receives the 0 converted
            ' to text; this gives rsMain a table to add the new row to.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0, 0)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' Update mode edits the row left in rsMain by the last successful GetRecord.
                dr = rsMain.Rows(0)
            End If
            FillRs()
            lResult = lClearData.InsertUpdateRecord(rsMain)
            Return lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            lClearData = Nothing
        End Try
    End Function
End Class
