' Keeps an account's Status in a one-row DataTable from dCapitalBidderMst and copies it to and
' from the Acno and Status properties. GetRecord loads the row for an account. InsertUpdateRecord
' writes the properties back and, on an update, first logs any Status change through
' bChangeHistory. rsMain links the two calls: an update saves into the row GetRecord loaded, and
' when no table has been loaded the save becomes an insert.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bCapitalBidderMst
    Inherits BusinessCommon

    Dim rsMain As DataTable
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCapitalBidderMst"

    Private mvarAcno As Double
    Private mvarStatus As Integer

    ''' <summary>
    ''' Passed to the change history as the operator (twice) and the node; nothing in this class
    ''' assigns them.
    ''' </summary>
    Public Operator_Renamed As Integer
    Public NodeId As Integer

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

   
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain.Rows(0)
                Acno = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                .Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                ' A Status of 0 is stored as 0, unlike an Acno of 0, which becomes DBNull.
                .Item("Status") = IIf(Status = 0, 0, Status)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", g_modName)
        End Try
    End Sub

    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsR As DataRow
        Dim ActualUpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum
        Dim dsMisc As dCapitalBidderMst

        Try
            
            dsMisc = New dCapitalBidderMst

            ActualUpdateMode = UpdateMode
            ' Without a loaded table the call is treated as an insert, whatever UpdateMode says;
            ' the caller's UpdateMode variable itself is not changed.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                ActualUpdateMode = Enums.EnumClass.DataUpdateEnum.Insert
            End If

            ' An add loads the account's table for its columns only: the properties keep the values
            ' the caller set, and the rows held are cleared so the added row is the one FillRs fills.
            If ActualUpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = dsMisc.GetRecord(Acno, Nothing)
            End If

            If ActualUpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rsR = rsMain.NewRow
                rsMain.Rows.Add(rsR)
            Else
                rsR = rsMain.Rows(0)
                ' RecordChanges has to run before FillRs, while the row still holds the old Status
                ' it compares against.
                RecordChanges()
            End If

            FillRs()
            InsertUpdateRecord = dsMisc.InsertUpdateRecord(rsMain)
            ' Runs whatever the save returned, re-reading the first row into the properties.
            FillProperties()

            dsMisc = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Private Sub RecordChanges()
        Dim strOld As String
        Dim lAuthoLevel As Boolean
        Dim mS As Object
        Dim nId As Integer
        Dim bch As bChangeHistory

        Try

            ' The working date and batch number are fetched before the comparison, so each update
            ' draws one ChangeHistoryBatchID number even when nothing is logged.
            mS = FetchWorkingDate(9999)

            Dim bRun As New bRunningNumbers
            nId = bRun.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                ' A null Status is read as 0. With Option Strict Off the comparison below is
                ' numeric, so an old 1 against a new 2 logs "Old Status: 1" and "New Status: 2".
                strOld = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With

            ' with Change History Details
            bch = New bChangeHistory

            If strOld <> Status Then
                lAuthoLevel = True
                
                bch.AddChanges(9999, nId, "CapitalBidderMst", "Status", strOld, "Old Status: " + strOld, CStr(Status), "New Status: " + CStr(Status), 0, 0, mS, Operator_Renamed, Operator_Renamed, BooleanEnum.TRUE_FROM_USER, NodeId, System.DBNull.Value, mvarAcno, 0, 0, Nothing)

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try

    End Sub


    Public Function GetRecord(ByRef AccountID As Double) As Boolean
        Dim dsMisc As dCapitalBidderMst

        Try

            dsMisc = New dCapitalBidderMst

            ' rsMain is replaced even when no row comes back, so a later InsertUpdateRecord will
            ' not switch to insert on its own.
            rsMain = dsMisc.GetRecord(AccountID, Nothing)

            ' Properties are filled only when a row exists; with no row they keep their earlier
            ' values and the call returns False.
            If rsMain.Rows.Count Then
                FillProperties()
                dsMisc = Nothing
                GetRecord = True
            Else
                GetRecord = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

End Class
