' Loads, edits and saves one pay nature record (a string Code, a description and a language id) by
' caching the table from dOLTASPayNature in rsMain and mapping its first row to and from the
' public properties. A caller runs GetRecord, edits the properties, sets Operator_Renamed and
' NodeId, then calls InsertUpdateRecord. That call either appends a fresh row or logs a changed
' description to change history, copies the properties into the row and passes the table to the
' data layer. GetList and AutoNo go straight to the data layer.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Functions.Basic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Functions.Logging
imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Functions

Public Class bOLTASPayNature
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOLTASPayNature"


    Dim mvarCode As String

    Public Property Code() As String
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As String)
            mvarCode = Value
        End Set
    End Property
    Dim mvarDescr As String

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property
    Dim mvarLangId As String

    Public Property LangId() As String
        Get
            LangId = mvarLangId
        End Get
        Set(ByVal Value As String)
            mvarLangId = Value
        End Set
    End Property
    Public Operator_Renamed As Integer
    Public NodeId As Integer


    Dim rsMain As DataTable
    Dim dr As DataRow

    Private Sub FillProperties()
        Try
            Code = IIf(IsDBNull(rsMain.Rows(0).Item("Code")), "", rsMain.Rows(0).Item("Code"))
            Descr = IIf(IsDBNull(rsMain.Rows(0).Item("Descr")), "", rsMain.Rows(0).Item("Descr"))
            LangId = IIf(IsDBNull(rsMain.Rows(0).Item("LangId")), "", rsMain.Rows(0).Item("LangId"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            Dim pLangId As String = ""

            Dim culture = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' The stored language id comes from the thread's UI culture name, not from the LangId
            ' property.
            pLangId = culture.TextInfo.CultureName

            dr = rsMain.Rows(0)

            ' An empty Code or Descr is written as DBNull, the reverse of FillProperties reading
            ' DBNull as an empty string.
            dr.Item("Code") = IIf(Code = "", DBNull.Value, Code)
            dr.Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
            dr.Item("LangId") = IIf(pLangId = "", DBNull.Value, pLangId)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when at least one row comes back; otherwise False, with rsMain set to the
    ''' empty table and the properties left unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As String) As Boolean
        Dim dOLTASPayNature As dOLTASPayNature

        Try
            dOLTASPayNature = New dOLTASPayNature
            rsMain = dOLTASPayNature.GetRecord(pCode)
            If rsMain.Rows.Count Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dOLTASPayNature = Nothing

        End Try
    End Function
    Public Function AutoNo() As Integer
        Dim dOLTASPayNature As dOLTASPayNature
        Try
            dOLTASPayNature = New dOLTASPayNature
            Return dOLTASPayNature.AutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", g_modName)
        Finally
            dOLTASPayNature = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dOLTASPayNature As dOLTASPayNature

        Try
            dOLTASPayNature = New dOLTASPayNature
            ' For an insert, or when nothing was loaded, GetRecord with an empty code reloads
            ' rsMain for its columns and a new row is appended; the result is True whenever no
            ' exception is raised.
            If (rsMain Is Nothing) Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord("")

                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' Logging must precede FillRs, since FillRs overwrites row 0 and the old
                ' description would be lost.
                RecordChanges()
            End If

            Call FillRs()
            If dOLTASPayNature.InsertUpdateRecord(rsMain) Then

            End If
            InsertUpdateRecord = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dOLTASPayNature = Nothing
        End Try
    End Function
    Private Sub RecordChanges()

        Dim boolModified As Boolean
        Dim pWorkingDate

        Dim pRefNo As Integer
        Dim prstAudit As DataTable
        Dim changeHis As bChangeHistory
        Dim pvarDescr As String

        Try
            pWorkingDate = FetchWorkingDate(9999)
            ' One batch number groups this call's entries and is drawn even when the description
            ' is unchanged.
            pRefNo = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            prstAudit = rsMain
            pvarDescr = IIf(IsDBNull(rsMain.Rows(0).Item("Descr")), "", rsMain.Rows(0).Item("Descr"))

            changeHis = New bChangeHistory

            ' A null stored Descr counts as empty; stored Cash with property Cash Deposit gives
            ' one entry with Old Descr: Cash and New Descr: Cash Deposit, keyed by mvarCode.
            If Not pvarDescr = Descr Then
                boolModified = True
                changeHis.AddChanges(9999, pRefNo, "OLTASPayNature", "Descr", pvarDescr, "Old Descr: " & pvarDescr, Descr, "New Descr: " & Descr, 0, 0, pWorkingDate, Operator_Renamed, 0, 0, NodeId, DBNull.Value, mvarCode, 0, 0, Nothing)
            End If
            prstAudit = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Empty results come back as Nothing rather than an empty table, so callers must check for
    ''' Nothing.
    ''' </summary>
    Public Function GetList(ByVal pOrder As myListOptions) As DataTable
        Dim dOLTASPayNature As dOLTASPayNature
        Dim rstemp As DataTable

        Try
            dOLTASPayNature = New dOLTASPayNature
            rstemp = dOLTASPayNature.GetList(pOrder)
            If rstemp.Rows.Count > 0 Then
                Return rstemp
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            dOLTASPayNature = Nothing
            rstemp = Nothing
        End Try
    End Function

End Class
