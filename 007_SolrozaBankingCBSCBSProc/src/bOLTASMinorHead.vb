' Loads, edits and saves one minor head record (an integer Code, a description, an IsTDS flag and
' a language id) by keeping the table fetched from dOLTASMinorHead in rsMain and mapping its first
' row to and from the public properties. A caller runs GetRecord, changes the properties, sets
' Operator_Renamed and NodeId, then calls InsertUpdateRecord. That call either starts a fresh row
' or logs field differences to change history, copies the properties back and passes the table to
' the data layer. GetList and AutoNo go straight to the data layer.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Functions.Basic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Functions.Logging
imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Functions

Public Class bOLTASMinorHead
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOLTASMinorHead"


    Dim mvarCode As Integer

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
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
    Dim mvarIsTDS As Short

    Public Property IsTDS() As Short
        Get
            IsTDS = mvarIsTDS
        End Get
        Set(ByVal Value As Short)
            mvarIsTDS = Value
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


    ''' <summary>
    ''' Cached table from the last GetRecord; row 0 must still hold the stored values when
    ''' RecordChanges compares them, before FillRs overwrites it.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow

    Private Sub FillProperties()
        Try
            Code = IIf(IsDBNull(rsMain.Rows(0).Item("Code")), 0, rsMain.Rows(0).Item("Code"))
            Descr = IIf(IsDBNull(rsMain.Rows(0).Item("Descr")), "", rsMain.Rows(0).Item("Descr"))
            IsTDS = IIf(IsDBNull(rsMain.Rows(0).Item("IsTDS")), 0, rsMain.Rows(0).Item("IsTDS"))
            LangId = IIf(IsDBNull(rsMain.Rows(0).Item("LangId")), "", rsMain.Rows(0).Item("LangId"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            Dim pLangId As String = ""

            ' LangId is taken from the current thread's UI culture name, not from the LangId
            ' property, so a save on an en-US UI thread writes en-US whatever LangId holds.
            Dim culture = System.Threading.Thread.CurrentThread.CurrentUICulture
            pLangId = culture.TextInfo.CultureName

            dr = rsMain.Rows(0)

            dr.Item("Code") = IIf(Code = 0, DBNull.Value, Code)
            dr.Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
            dr.Item("IsTDS") = IsTDS
            dr.Item("LangId") = IIf(pLangId = "", DBNull.Value, pLangId)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' The row count converts to True when nonzero; with no rows the Boolean default False is
    ''' returned, rsMain holds the empty table and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Short) As Boolean
        Dim dOLTASMinorHead As dOLTASMinorHead

        Try
            dOLTASMinorHead = New dOLTASMinorHead
            rsMain = dOLTASMinorHead.GetRecord(pCode)
            If rsMain.Rows.Count Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dOLTASMinorHead = Nothing

        End Try
    End Function
    Public Function AutoNo() As Integer
        Dim dOLTASMinorHead As dOLTASMinorHead
        Try
            dOLTASMinorHead = New dOLTASMinorHead
            Return dOLTASMinorHead.AutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", g_modName)
        Finally
            dOLTASMinorHead = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True whenever no exception is raised, whatever dOLTASMinorHead.InsertUpdateRecord
    ''' returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dOLTASMinorHead As dOLTASMinorHead

        Try
            dOLTASMinorHead = New dOLTASMinorHead
            ' For an insert, or when nothing was loaded, GetRecord(0) reloads rsMain to get its
            ' columns and a new row is appended; FillRs writes row 0, which is that new row when
            ' code 0 yields no rows.
            If (rsMain Is Nothing) Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)

                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' Changes are logged before FillRs, because FillRs overwrites row 0 and the
                ' comparison would then find no difference.
                RecordChanges()
            End If

            Call FillRs()
            If dOLTASMinorHead.InsertUpdateRecord(rsMain) Then

            End If
            InsertUpdateRecord = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dOLTASMinorHead = Nothing
        End Try
    End Function
    Private Sub RecordChanges()

        Dim boolModified As Boolean
        Dim pWorkingDate

        Dim pRefNo As Integer
        Dim prstAudit As DataTable
        Dim changeHis As bChangeHistory
        Dim pvarDescr As String
        Dim pvarIsTDS As Short

        Try
            ' Every entry from one call shares batch number pRefNo, drawn before any comparison,
            ' so each update call takes a number even when nothing differs.
            pWorkingDate = FetchWorkingDate(9999)
            pRefNo = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            prstAudit = rsMain
            pvarDescr = IIf(IsDBNull(rsMain.Rows(0).Item("Descr")), "", rsMain.Rows(0).Item("Descr"))
            pvarIsTDS = IIf(IsDBNull(rsMain.Rows(0).Item("IsTDS")), 0, rsMain.Rows(0).Item("IsTDS"))

            changeHis = New bChangeHistory

            ' DBNull is read as empty, so a null versus empty Descr is not logged; stored Descr
            ' Salary with property Salary Tax gives one entry with Old Descr: Salary and New
            ' Descr: Salary Tax, keyed by mvarCode.
            If Not pvarDescr = Descr Then
                boolModified = True
                changeHis.AddChanges(9999, pRefNo, "OLTASMinorHead", "Descr", pvarDescr, "Old Descr: " & pvarDescr, Descr, "New Descr: " & Descr, 0, 0, pWorkingDate, Operator_Renamed, 0, 0, NodeId, DBNull.Value, mvarCode, 0, 0, Nothing)
            End If
            If Not (pvarIsTDS = IsTDS) Then
                boolModified = True
                changeHis.AddChanges(9999, pRefNo, "OLTASMinorHead", "IsTDS", pvarIsTDS, "Old IsTDS: " & pvarIsTDS, IsTDS, "New IsTDS: " & IsTDS, 0, 0, pWorkingDate, Operator_Renamed, 0, 0, NodeId, DBNull.Value, mvarCode, 0, 0, Nothing)
            End If
            prstAudit = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing, not an empty table, when no rows come back, so callers must test for
    ''' Nothing; clearing rstemp in Finally does not affect the table already returned.
    ''' </summary>
    Public Function GetList(ByVal pOrder As myListOptions) As DataTable
        Dim dOLTASMinorHead As dOLTASMinorHead
        Dim rstemp As DataTable

        Try
            dOLTASMinorHead = New dOLTASMinorHead
            rstemp = dOLTASMinorHead.GetList(pOrder)
            If rstemp.Rows.Count > 0 Then
                Return rstemp
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            dOLTASMinorHead = Nothing
            rstemp = Nothing
        End Try
    End Function

End Class
