' Keeps one FD reprint reason record in memory and moves it between a DataTable and typed
' properties. GetRecord loads the table from dFDReprintReason into rsMain and copies row 0 into
' the properties. InsertUpdateRecord copies the properties back into row 0 and hands the table to
' the data layer. rsMain is shared by these calls, so an update writes over whatever record was
' loaded last. PassReject loads a record, stamps the authorisation fields and saves it, while the
' two list functions just pass data-layer tables through.
Option Strict Off
Option Explicit On



Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bFDReprintReason
	Inherits BusinessCommon

	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDReprintReason"

	Private mvarFDPrintCode As Short
	Private mvarFDPrintReason As String
	Private mvarOperator As Integer
	Private mvarSupervisor As Integer
	Private mvarIsAuthorised As Byte
	''' <summary>
	''' Status exposes this Short as Integer, so with Option Strict Off a value outside the Short
	''' range overflows when it is assigned.
	''' </summary>
	Private mvarStatus As Short

	''' <summary>
	''' Table from the last GetRecord call; FillProperties and FillRs only touch Rows(0).
	''' </summary>
	Dim rsMain As DataTable


    Public Property FDPrintCode() As Short
        Get
            FDPrintCode = mvarFDPrintCode
        End Get
        Set(ByVal value As Short)
            mvarFDPrintCode = value
        End Set
    End Property

    Public Property FDPrintReason() As String
        Get
            FDPrintReason = mvarFDPrintReason
        End Get
        Set(ByVal value As String)
            mvarFDPrintReason = value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal value As Byte)
            mvarIsAuthorised = value
        End Set
    End Property

    ''' <summary>
    ''' Turns DBNull into 0 or "" so the properties never hold DBNull; an empty table makes Rows(0)
    ''' throw, and the error is wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                FDPrintCode = IIf(IsDBNull(.Rows(0).Item("FDPrintCode")), 0, .Rows(0).Item("FDPrintCode"))
                FDPrintReason = IIf(IsDBNull(.Rows(0).Item("FDPrintReason")), "", .Rows(0).Item("FDPrintReason"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                IsAuthorised = IIf(IsDBNull(.Rows(0).Item("IsAuthorised")), 0, .Rows(0).Item("IsAuthorised"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties, writing 0 or "" as DBNull, so a stored zero cannot be told apart
    ''' from a missing value: Status 0 is saved as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain
                .Rows(0).Item("FDPrintCode") = IIf(FDPrintCode = 0, DBNull.Value, FDPrintCode)
                .Rows(0).Item("FDPrintReason") = IIf(FDPrintReason = "", DBNull.Value, FDPrintReason)
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0).Item("IsAuthorised") = IIf(IsAuthorised = 0, DBNull.Value, IsAuthorised)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub


    Private Sub SaveAll()
    End Sub 'SaveAll

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row; otherwise the result stays
    ''' False and the properties keep their old values, but rsMain is still replaced.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try

            Dim lFDR As New dFDReprintReason
            rsMain = lFDR.GetRecord(pCode)

            ' With Option Strict Off, a non-zero row count is read as True.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If

            lFDR = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Relies on rsMain from an earlier GetRecord, so load a record before calling this with
    ''' Update.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim lFDR As New dFDReprintReason
        Try
            lFDR = New dFDReprintReason
            ' When no table has been loaded yet, the record is fetched using the current
            ' FDPrintCode.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(FDPrintCode)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The new row is appended, but FillRs still writes into Rows(0).
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            Call FillRs()
            Call SaveAll()

            ' The Boolean result comes straight from the data layer's save.
            InsertUpdateRecord = lFDR.InsertUpdateRecord(rsMain)
            lFDR = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Stamps IsAuthorised 1 and the supervisor on the record, then sets Status 1 for Pass or 9 for
    ''' Reject and saves. It returns False when the record is missing or the save fails.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pnCode As Integer, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Try
            Dim dtToday As Object

            dtToday = gWorkingDateOfHO()
            PassReject = False

            If Not GetRecord(pnCode) Then GoTo err_Renamed

            IsAuthorised = 1

            Supervisor = pnSpr

            ' For any enum value other than Pass or Reject, nothing is saved and the function
            ' returns False.
            If pntPassReject = TransactionPassRejectEnum.Pass Then
                Status = 1
                If Not InsertUpdateRecord(DataUpdateEnum.Update) Then GoTo err_Renamed
                PassReject = True
            ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                Status = 9
                If InsertUpdateRecord(DataUpdateEnum.Update) Then
                    PassReject = True
                Else
                    GoTo err_Renamed
                End If
            End If

            Exit Function
' This label sits just before Catch, so a jump here leaves the function with PassReject still
' False instead of throwing.
err_Renamed:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Passes the data layer's table of unauthorised records straight through.
    ''' </summary>
    Public Function GetUnAuthorisedList() As DataTable
        Try

            Dim lFDR As New dFDReprintReason
            lFDR = New dFDReprintReason
            GetUnAuthorisedList = lFDR.GetUnAuthorisedList()
            lFDR = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's full list straight through.
    ''' </summary>
    Public Function GetList() As DataTable
        Try

            Dim lFDR As New dFDReprintReason
            lFDR = New dFDReprintReason
            GetList = lFDR.GetList()
            lFDR = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function
End Class
