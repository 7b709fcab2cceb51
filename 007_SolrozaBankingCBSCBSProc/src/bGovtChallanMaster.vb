' Loads, edits and saves one government challan master record, keeping it as row 0 of the cached
' DataTable rsMain that dGovtChallanMaster returns. FillProperties copies row 0 into the
' properties and FillRs copies them back, mapping nulls to 0 or "" and back again.
' InsertUpdateRecord makes sure a table exists, prepares row 0 for an insert or logs each field
' difference for an update, then passes the table to the data layer and reloads the properties.
' Change-history entries use the Corrected* fields, so callers set those before saving.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Public Class bGovtChallanMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' A value of 0 means "no number"; FillRs stores it as DBNull.
    ''' </summary>
    Private mvarChallanNo As Short
    Private mvarChallanDesc As String
    Private mvarGovtHeadAllowed As String
    Private mvarGovtSubHeadAllowed As String
    ''' <summary>
    ''' Unlike the other fields, 0 is written to the row as 0 and not as DBNull.
    ''' </summary>
    Private mvarReqPANTAN As Short
    Private mvarMinorHeadAllowed As String

    ''' <summary>
    ''' Batch number drawn in RecordChanges; every history entry from one update shares it.
    ''' </summary>
    Private iBatchID As Integer

    ''' <summary>
    ''' Set to True by RecordChanges whenever any compared field differs.
    ''' </summary>
    Private bDataChanged As Boolean

    ''' <summary>
    ''' Operator, node and branch recorded in change history; a branch of 0 becomes 9999 before
    ''' logging.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer

    ''' <summary>
    ''' Only row 0 is ever read or written; it holds the old values until FillRs overwrites them.
    ''' </summary>
    Private rsMain As DataTable
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGovtChallanMaster"

    Public Property ChallanNo() As Short
        Get
            ChallanNo = mvarChallanNo
        End Get
        Set(ByVal Value As Short)
            mvarChallanNo = Value
        End Set
    End Property

    Public Property ChallanDesc() As String
        Get
            ChallanDesc = mvarChallanDesc
        End Get
        Set(ByVal Value As String)
            mvarChallanDesc = Value
        End Set
    End Property

    Public Property GovtHeadAllowed() As String
        Get
            GovtHeadAllowed = mvarGovtHeadAllowed
        End Get
        Set(ByVal Value As String)
            mvarGovtHeadAllowed = Value
        End Set
    End Property

    Public Property GovtSubHeadAllowed() As String
        Get
            GovtSubHeadAllowed = mvarGovtSubHeadAllowed
        End Get
        Set(ByVal Value As String)
            mvarGovtSubHeadAllowed = Value
        End Set
    End Property

    Public Property ReqPANTAN() As Short
        Get
            ReqPANTAN = mvarReqPANTAN
        End Get
        Set(ByVal Value As Short)
            mvarReqPANTAN = Value
        End Set
    End Property

    Public Property MinorHeadAllowed() As String
        Get
            MinorHeadAllowed = mvarMinorHeadAllowed
        End Get
        Set(ByVal Value As String)
            mvarMinorHeadAllowed = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                ' Needs at least one row. A DBNull column becomes 0 or "", so a null ChallanDesc
                ' reads as "".
                ChallanNo = IIf(IsDBNull(.Rows(0).Item("ChallanNo")), 0, .Rows(0).Item("ChallanNo"))
                ChallanDesc = IIf(IsDBNull(.Rows(0).Item("ChallanDesc")), "", .Rows(0).Item("ChallanDesc"))
                GovtHeadAllowed = IIf(IsDBNull(.Rows(0).Item("GovtHeadAllowed")), "", .Rows(0).Item("GovtHeadAllowed"))
                GovtSubHeadAllowed = IIf(IsDBNull(.Rows(0).Item("GovtSubHeadAllowed")), "", .Rows(0).Item("GovtSubHeadAllowed"))
                ReqPANTAN = IIf(IsDBNull(.Rows(0).Item("ReqPANTAN")), 0, .Rows(0).Item("ReqPANTAN"))
                MinorHeadAllowed = IIf(IsDBNull(.Rows(0).Item("MinorHeadAllowed")), "", .Rows(0).Item("MinorHeadAllowed"))
            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillProperties", g_modName))
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Reverses FillProperties: 0 and "" go back to DBNull, so a null column that was
                ' loaded and not edited is saved as null again.
                .Rows(0).Item("ChallanNo") = IIf(ChallanNo = 0, DBNull.Value, ChallanNo)
                .Rows(0).Item("ChallanDesc") = IIf(ChallanDesc = "", DBNull.Value, ChallanDesc)
                .Rows(0).Item("GovtHeadAllowed") = IIf(GovtHeadAllowed = "", DBNull.Value, GovtHeadAllowed)
                .Rows(0).Item("GovtSubHeadAllowed") = IIf(GovtSubHeadAllowed = "", DBNull.Value, GovtSubHeadAllowed)
                .Rows(0).Item("ReqPANTAN") = ReqPANTAN
                .Rows(0).Item("MinorHeadAllowed") = IIf(MinorHeadAllowed = "", DBNull.Value, MinorHeadAllowed)
            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillRs", g_modName))
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when no row matches and leaves the properties unchanged, but rsMain is still
    ''' replaced by the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal pChallanNo As Short) As Boolean
        Try
            Dim rsSearch As dGovtChallanMaster = New dGovtChallanMaster()
            rsMain = rsSearch.GetRecord(pChallanNo)
            ' A non-zero row count converts to True under Option Strict Off.
            If rsMain.Rows.Count() Then
                FillProperties()
                GetRecord = True
            End If
            rsSearch = Nothing
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", g_modName))
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim methodRes As Boolean
            Dim obj As dGovtChallanMaster = New dGovtChallanMaster()
            ' With nothing loaded, GetRecord(0) replaces this empty table with whatever the data
            ' layer returns for challan 0, which supplies the columns that NewRow and FillRs use.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' The rows held before are cleared, so the added row is the row 0 that FillRs fills.
                rsMain.Rows.Clear()
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' Must run before FillRs, because it compares row 0's old values with the new
            ' properties; after FillRs they would match and nothing would be logged.
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                RecordChanges()
            End If
            FillRs()
            methodRes = obj.InsertUpdateRecord(rsMain)
            ' Picks up whatever row 0 holds after the data-layer call, including any value the
            ' call wrote into the table.
            FillProperties()
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999

                ' An insert gets a single history entry keyed by ChallanNo, with no per-field
                ' detail.
                ADDChangeHistory(CorrectedBranchCode, "GovtChallanMaster", "ChallanNo", CStr(ChallanNo), "New ChallanNo " & CStr(ChallanNo), ChallanNo, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, ChallanNo, 0, Nothing, Nothing, 0)
            End If
            obj = Nothing
            InsertUpdateRecord = methodRes
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", g_modName))
        End Try
    End Function

    ''' <summary>
    ''' A blank or spaces-only list, such as "  ", skips the data layer and returns an empty
    ''' DataTable with no columns.
    ''' </summary>
    Public Function GetListBySubHead(ByVal strSubHeadList As String, Optional ByVal IsRACode As Boolean = False) As DataTable
        Dim rsData As New DataTable
        Dim rsSearch As dGovtChallanMaster
        Try
            rsSearch = New dGovtChallanMaster()
            If Trim(strSubHeadList) <> "" Then
                rsData = rsSearch.GetListBySubHead(strSubHeadList, IsRACode)
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListBySubHead", g_modName))
        Finally
            rsSearch = Nothing
        End Try
        Return rsData
    End Function
    ''' <summary>
    ''' Compares each stored column with its property and adds one history entry per difference, all
    ''' under one working date and one batch ID.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            ' Same 9999 fallback as in InsertUpdateRecord, because this runs before that check on
            ' the update path.
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            Dim curDate As Object
            curDate = FetchWorkingDate(CorrectedBranchCode)
            Dim objRunningNumbers As bRunningNumbers = New bRunningNumbers()
            ' A batch ID is taken on every update call, even when no field turns out to differ.
            iBatchID = CInt(objRunningNumbers.NextNumber(EnumClass.RunningNumbersEnum.BatchID))
            With rsMain
                Dim mvarchangehistory As bChangeHistory = New bChangeHistory()
                ' Compared as numbers. For example, stored 5 and property 7 log "Old ChallanNo :
                ' 5" and "New ChallanNo: 7".
                If GetShortValue(rsMain.Rows(0).Item("ChallanNo")) <> ChallanNo Then
                    bDataChanged = True
                    mvarchangehistory.AddChanges(CorrectedBranchCode, iBatchID, "GovtChallanMaster", "ChallanNo", CStr(GetShortValue(rsMain.Rows(0).Item("ChallanNo"))), "Old ChallanNo : " & CStr(GetShortValue(rsMain.Rows(0).Item("ChallanNo"))), CStr(ChallanNo), "New ChallanNo: " & CStr(ChallanNo), ChallanNo, 0, curDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, ChallanNo, 0, Nothing, Nothing)
                End If
                ' Both sides are trimmed, and & "" turns a Nothing property into "". A DBNull
                ' column gives "" from ToString, so null against empty logs nothing, and "ABC "
                ' against "ABC" logs nothing either.
                If rsMain.Rows(0).Item("ChallanDesc").ToString.Trim <> (ChallanDesc & "").Trim Then
                    bDataChanged = True
                    mvarchangehistory.AddChanges(CorrectedBranchCode, iBatchID, "GovtChallanMaster", "ChallanDesc", rsMain.Rows(0).Item("ChallanDesc").ToString.Trim, "Old ChallanDesc : " & rsMain.Rows(0).Item("ChallanDesc").ToString.Trim, (ChallanDesc & "").Trim, "New ChallanDesc: " & (ChallanDesc & "").Trim, ChallanNo, 0, curDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, ChallanNo, 0, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("GovtHeadAllowed").ToString.Trim <> (GovtHeadAllowed & "").Trim Then
                    bDataChanged = True
                    mvarchangehistory.AddChanges(CorrectedBranchCode, iBatchID, "GovtChallanMaster", "GovtHeadAllowed", rsMain.Rows(0).Item("GovtHeadAllowed").ToString.Trim, "Old GovtHeadAllowed : " & rsMain.Rows(0).Item("GovtHeadAllowed").ToString.Trim, (GovtHeadAllowed & "").Trim, "New GovtHeadAllowed: " & (GovtHeadAllowed & "").Trim, ChallanNo, 0, curDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, ChallanNo, 0, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("GovtSubHeadAllowed").ToString.Trim <> (GovtSubHeadAllowed & "").Trim Then
                    bDataChanged = True
                    mvarchangehistory.AddChanges(CorrectedBranchCode, iBatchID, "GovtChallanMaster", "GovtSubHeadAllowed", rsMain.Rows(0).Item("GovtSubHeadAllowed").ToString.Trim, "Old GovtSubHeadAllowed : " & rsMain.Rows(0).Item("GovtSubHeadAllowed").ToString.Trim, (GovtSubHeadAllowed & "").Trim, "New GovtSubHeadAllowed: " & (GovtSubHeadAllowed & "").Trim, ChallanNo, 0, curDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, ChallanNo, 0, Nothing, Nothing)
                End If
                ' Numeric comparison, so a stored DBNull counts the same as a property of 0 only
                ' if GetShortValue maps it to 0.
                If GetShortValue(rsMain.Rows(0).Item("ReqPANTAN")) <> ReqPANTAN Then
                    bDataChanged = True
                    mvarchangehistory.AddChanges(CorrectedBranchCode, iBatchID, "GovtChallanMaster", "ReqPANTAN", CStr(GetShortValue(rsMain.Rows(0).Item("ReqPANTAN"))), "Old ReqPANTAN : " & CStr(GetShortValue(rsMain.Rows(0).Item("ReqPANTAN"))), CStr(ReqPANTAN), "New ReqPANTAN: " & CStr(ReqPANTAN), ChallanNo, 0, curDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, ChallanNo, 0, Nothing, Nothing)
                End If
                If rsMain.Rows(0).Item("MinorHeadAllowed").ToString.Trim <> (MinorHeadAllowed & "").Trim Then
                    bDataChanged = True
                    mvarchangehistory.AddChanges(CorrectedBranchCode, iBatchID, "GovtChallanMaster", "MinorHeadAllowed", rsMain.Rows(0).Item("MinorHeadAllowed").ToString.Trim, "Old MinorHeadAllowed : " & rsMain.Rows(0).Item("MinorHeadAllowed").ToString.Trim, (MinorHeadAllowed & "").Trim, "New MinorHeadAllowed: " & (MinorHeadAllowed & "").Trim, ChallanNo, 0, curDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, ChallanNo, 0, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RecordChanges", g_modName))
        End Try
    End Sub

End Class
