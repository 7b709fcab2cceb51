' Loads one broker row through CBSData.dBrokerMaster, copies it into properties, and writes edited
' properties back into that row for saving. GetRecord fills rsMain, whose row 0 then keeps the
' last fetched values. For an insert, InsertUpdateRecord builds a fresh row. For an update, it
' first logs each changed field through RecordChanges and only then lets FillRs overwrite the row.
' Null columns load as 0 or an empty string, and a zero BrokerType, BrokerAcno or CommApplied is
' saved back as DBNull.
Option Strict Off
Option Explicit On

Public Class bBrokerMaster
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBrokerMaster"

    Private mvarCode As Short
    Private mvarDescr As String
    Private mvarBrokerType As Short
    Private mvarBrokerAcno As Double
    ''' <summary>
    ''' Declared without a type, so it is an Object; it can hold a date read from the row or the
    ''' integer 0 that FillProperties puts in for a null.
    ''' </summary>
    Private mvarLastCommApplDate
    Private mvarCommApplied As Decimal

    ''' <summary>
    ''' Operator_Renamed and NodeId are stamped on every change-history entry RecordChanges writes,
    ''' so the caller sets them before an update.
    ''' </summary>
    Public Operator_Renamed As Integer
    Public NodeId As Integer

    ''' <summary>
    ''' Row 0 of this table holds the values from the last GetRecord; RecordChanges compares against
    ''' it, so nothing may overwrite it before that comparison.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal value As String)
            mvarDescr = value
        End Set
    End Property

    Public Property BrokerType() As Short
        Get
            BrokerType = mvarBrokerType
        End Get
        Set(ByVal value As Short)
            mvarBrokerType = value
        End Set
    End Property

    Public Property BrokerAcno() As Double
        Get
            BrokerAcno = mvarBrokerAcno
        End Get
        Set(ByVal value As Double)
            mvarBrokerAcno = value
        End Set
    End Property

    Public Property LastCommApplDate() As Object
        Get
            LastCommApplDate = mvarLastCommApplDate
        End Get
        Set(ByVal value As Object)
            mvarLastCommApplDate = value
        End Set
    End Property

    Public Property CommApplied() As Decimal
        Get
            CommApplied = mvarCommApplied
        End Get
        Set(ByVal value As Decimal)
            mvarCommApplied = value
        End Set
    End Property
    ''' <summary>
    ''' Reads only row 0, and a DBNull column becomes 0 or an empty string. A null LastCommApplDate
    ''' becomes the integer 0, not a date, and FillRs turns that back into DBNull because IsDate(0)
    ''' is False.
    ''' </summary>
    Private Sub FillProperties()

        Dim dr As DataRow = rsMain.Rows(0)

        With dr
            Me.Code = IIf(IsDBNull(.Item("Code")), 0, .Item("Code"))
            Me.Descr = IIf(IsDBNull(.Item("Descr")), "", .Item("Descr"))
            Me.BrokerType = IIf(IsDBNull(.Item("BrokerType")), 0, .Item("BrokerType"))
            Me.BrokerAcno = IIf(IsDBNull(.Item("BrokerAcno")), 0, .Item("BrokerAcno"))
            Me.LastCommApplDate = IIf(IsDBNull(.Item("LastCommApplDate")), 0, .Item("LastCommApplDate"))
            Me.CommApplied = IIf(IsDBNull(.Item("CommApplied")), 0, .Item("CommApplied"))
        End With

    End Sub


    Private Sub FillRs()

        Dim dr As DataRow = rsMain.Rows(0)

        With dr
            ' Code and Descr are written as they are. A zero type, account number or commission is
            ' stored as DBNull, so BrokerType 0 that is saved and reloaded reads back as 0 again.
            .Item("Code") = Me.Code
            .Item("Descr") = Me.Descr
            .Item("BrokerType") = IIf(Me.BrokerType = 0, DBNull.Value, Me.BrokerType)
            .Item("BrokerAcno") = IIf(Me.BrokerAcno = 0, DBNull.Value, Me.BrokerAcno)
            .Item("LastCommApplDate") = IIf(IsDate(Me.LastCommApplDate) = True, Me.LastCommApplDate, DBNull.Value)
            .Item("CommApplied") = IIf(Me.CommApplied = 0, DBNull.Value, Me.CommApplied)
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns a row; with no table or no rows it falls
    ''' through to False and leaves the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Dim dBrokerMaster As CBSData.dBrokerMaster
        Try
            dBrokerMaster = New CBSData.dBrokerMaster
            rsMain = dBrokerMaster.GetRecord(pCode)
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dBrokerMaster = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dBrokerMaster As CBSData.dBrokerMaster

        Try
            dBrokerMaster = New CBSData.dBrokerMaster
            ' For an insert, or when nothing was loaded, a new row is added to the table returned
            ' for code 0, which gives it the columns FillRs writes; history logging is skipped
            ' because there are no old values.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            Else
                ' History must be recorded before FillRs, because FillRs replaces the old values
                ' in row 0 that RecordChanges reads.
                RecordChanges()
            End If

            FillRs()

            Return dBrokerMaster.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dBrokerMaster = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compares each field of row 0 with the current property value and adds one change-history
    ''' entry per difference. Code is not compared; it identifies the record in every entry through
    ''' mvarCode.
    ''' </summary>
    Private Sub RecordChanges()

        Dim Changed As Boolean
        Dim dWorkingDate As Object
        Dim nNodeSerialNo As Integer

        Try
            ' The working date and batch number are fetched once, so every entry from this save
            ' shares them.
            dWorkingDate = FetchWorkingDate(9999)

            Dim oRunningNumbers As New bRunningNumbers
            nNodeSerialNo = oRunningNumbers.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            'to get the last values fetched
            With rsMain
                Dim PreDescr As String
                Dim PreBrokerType As Short
                Dim PreBrokerAcno As Double
                Dim PreLastCommApplDate
                Dim PreCommApplied As Decimal
                Dim strOld As String = "", strNew As String = ""

                ' Nulls are mapped the same way as in FillProperties, so a field that was null and
                ' is still 0 or empty counts as unchanged.
                PreDescr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
                PreBrokerType = IIf(IsDBNull(.Rows(0).Item("BrokerType")), 0, .Rows(0).Item("BrokerType"))
                PreBrokerAcno = IIf(IsDBNull(.Rows(0).Item("BrokerAcno")), 0, .Rows(0).Item("BrokerAcno"))
                PreLastCommApplDate = IIf(IsDBNull(.Rows(0).Item("LastCommApplDate")), 0, .Rows(0).Item("LastCommApplDate"))
                PreCommApplied = IIf(IsDBNull(.Rows(0).Item("CommApplied")), 0, .Rows(0).Item("CommApplied"))

                Dim oChangeHistory As New bChangeHistory

                If PreDescr <> Me.Descr Then
                    Changed = True
                    oChangeHistory.AddChanges(9999, nNodeSerialNo, "BrokerMaster", "Descr", PreDescr, "Old Descr: " & PreDescr, Me.Descr, "New Descr: " & Me.Descr, 0, 0, dWorkingDate, Me.Operator_Renamed, Me.Operator_Renamed, 1, Me.NodeId, DBNull.Value, Me.mvarCode, 0, 0, Nothing)
                End If

                If PreBrokerType <> Me.BrokerType Then
                    Changed = True
                    oChangeHistory.AddChanges(9999, nNodeSerialNo, "BrokerMaster", "BrokerType", PreBrokerType, "Old BrokerType: " & PreBrokerType, Me.BrokerType, "New BrokerType: " & Me.BrokerType, 0, 0, dWorkingDate, Me.Operator_Renamed, Me.Operator_Renamed, 1, Me.NodeId, DBNull.Value, Me.mvarCode, 0, 0, Nothing)

                End If

                If PreBrokerAcno <> Me.BrokerAcno Then
                    Changed = True
                    oChangeHistory.AddChanges(9999, nNodeSerialNo, "BrokerMaster", "BrokerAcno", PreBrokerAcno, "Old BrokerAcno: " & PreBrokerAcno, Me.BrokerAcno, "New BrokerAcno: " & Me.BrokerAcno, 0, 0, dWorkingDate, Me.Operator_Renamed, Me.Operator_Renamed, 1, Me.NodeId, DBNull.Value, Me.mvarCode, 0, 0, Nothing)

                End If

                ' Dates go through AreOldDateNewDateDiffer instead of <>, since the old value may
                ' be the integer 0 or a date; the strOld and strNew passed to it are the texts
                ' that get logged.
                If AreOldDateNewDateDiffer(PreLastCommApplDate, Me.LastCommApplDate, strOld, strNew) Then
                    Changed = True
                    oChangeHistory.AddChanges(9999, nNodeSerialNo, "BrokerMaster", "LastCommApplDate", strOld, "Old LastCommApplDate: " & strOld, strNew, "New LastCommApplDate: " & strNew, 0, 0, dWorkingDate, Me.Operator_Renamed, Me.Operator_Renamed, 1, Me.NodeId, DBNull.Value, Me.mvarCode, 0, 0, Nothing)

                End If

                If PreCommApplied <> Me.CommApplied Then
                    Changed = True
                    oChangeHistory.AddChanges(9999, nNodeSerialNo, "BrokerMaster", "CommApplied", PreCommApplied, "Old CommApplied: " & PreCommApplied, Me.CommApplied, "New CommApplied: " & Me.CommApplied, 0, 0, dWorkingDate, Me.Operator_Renamed, Me.Operator_Renamed, 1, Me.NodeId, DBNull.Value, Me.mvarCode, 0, 0, Nothing)

                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub
    ''' <summary>
    ''' Passes the broker type straight to the data layer and returns the table it gives back.
    ''' </summary>
    Public Function GetBrokerList(ByVal pBrokerType As Short) As DataTable
        Dim dBrokerMaster As CBSData.dBrokerMaster

        Try
            dBrokerMaster = New CBSData.dBrokerMaster
            Return dBrokerMaster.GetBrokerList(pBrokerType)

        Catch ex As Exception
            Call LANVOVEXError(ex, "GetBrokerList", gModuleName)

        Finally
            dBrokerMaster = Nothing
        End Try
    End Function
End Class
