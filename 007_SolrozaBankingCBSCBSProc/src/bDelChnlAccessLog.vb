' Keeps one delivery-channel access log record in memory and moves it between its properties and a
' single-row DataTable exchanged with the dDelChnlAccessLog data class. GetRecord loads a row by
' its Auto key and FillProperties copies that row into the properties. InsertUpdateRecord makes
' sure rsMain has columns, adds a blank first row for an insert, and lets FillRs copy the
' properties into row 0 before the table goes to the data layer. Both copy directions read or
' write row 0 only. For an update, GetRecord must have loaded the row first.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSProc.basGen

Public Class bDelChnlAccessLog : Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDelChnlAccessLog"
    ''' <summary>
    ''' Filled from the Auto column, but FillRs never writes it back, so setting it has no effect on
    ''' what is saved.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Private mvarChennelID As eDeliveryChannels 'local copy
    Private mvarBatchID As Integer 'local copy
    Private mvarCustID As Integer 'local copy
    Private mvarUserId As String 'local copy
    ''' <summary>
    ''' Declared as Object so it can keep DBNull when the stored column is null.
    ''' </summary>
    Private mvarDateTime As Object 'local copy
    Private mvarTask As String 'local copy
    Private mvarRemarks As String 'local copy

    ''' <summary>
    ''' Shared by every method here: GetRecord replaces it, FillProperties reads row 0 and FillRs
    ''' writes row 0.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property ChennelID() As eDeliveryChannels
        Get
            ChennelID = mvarChennelID
        End Get
        Set(ByVal value As eDeliveryChannels)
            mvarChennelID = value
        End Set
    End Property

    Public Property BatchID() As Integer
        Get
            BatchID = mvarBatchID
        End Get
        Set(ByVal value As Integer)
            mvarBatchID = value
        End Set
    End Property

    Public Property CustID() As Integer
        Get
            CustID = mvarCustID
        End Get
        Set(ByVal value As Integer)
            mvarCustID = value
        End Set
    End Property

    Public Property UserId() As String
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal value As String)
            mvarUserId = value
        End Set
    End Property

    Public Property DateTime() As Object
        Get
            DateTime = mvarDateTime
        End Get
        Set(ByVal value As Object)
            mvarDateTime = value
        End Set
    End Property

    Public Property Task() As String
        Get
            Task = mvarTask
        End Get
        Set(ByVal value As String)
            mvarTask = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property

    ''' <summary>
    ''' Callers run this only after checking that the table has a row, because .Rows(0) throws on an
    ''' empty table. Null numeric columns become 0 and null text columns become "".
    ''' </summary>
    Private Sub FillProperties()
        Const ProcName As String = "FillProperties"

        Try

            With rsMain

                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                ChennelID = IIf(IsDBNull(.Rows(0)("ChennelID")), 0, .Rows(0)("ChennelID"))
                BatchID = IIf(IsDBNull(.Rows(0)("BatchID")), 0, .Rows(0)("BatchID"))
                CustID = IIf(IsDBNull(.Rows(0)("CustID")), 0, .Rows(0)("CustID"))
                UserId = IIf(IsDBNull(.Rows(0)("UserID")), "", .Rows(0)("UserID"))
                ' Unlike the other columns, a null date stays DBNull rather than becoming a
                ' default value, so FillRs later sees it as not a date and writes null again.
                DateTime = IIf(IsDBNull(.Rows(0)("DateTime")), System.DBNull.Value, .Rows(0)("DateTime"))
                Task = IIf(IsDBNull(.Rows(0)("Task")), "", .Rows(0)("Task"))
                Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FillProperties: a 0 number or an empty string is stored as DBNull. For example,
    ''' CustID 0 is saved as null and CustID 42 as 42. A real zero therefore cannot be told apart
    ''' from a missing value.
    ''' </summary>
    Private Sub FillRs()
        Const ProcName As String = "FillRs"

        Try

            With rsMain

                .Rows(0)("ChennelID") = IIf(ChennelID = 0, System.DBNull.Value, ChennelID)
                .Rows(0)("BatchID") = IIf(BatchID = 0, System.DBNull.Value, BatchID)
                .Rows(0)("CustID") = IIf(CustID = 0, System.DBNull.Value, CustID)
                .Rows(0)("UserID") = IIf(UserId = "", System.DBNull.Value, UserId)
                ' Any value that IsDate rejects, such as DBNull or unparsable text, is saved as
                ' null instead of raising an error.
                .Rows(0)("DateTime") = IIf(IsDate(DateTime), DateTime, System.DBNull.Value)
                .Rows(0)("Task") = IIf(Task = "", System.DBNull.Value, Task)
                .Rows(0)("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. In that case the properties
    ''' are refreshed from the first row. Otherwise the result stays at the Boolean default, False.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Double, Optional ByVal dt As DataTable = Nothing) As Boolean

        Const ProcName As String = "GetRecord"
        Dim db As New dDelChnlAccessLog

        Try

            db = New dDelChnlAccessLog
            rsMain = db.GetRecord(pAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function

            End If
            db = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Const ProcName As String = "InsertUpdateRecord"
        Dim nRow As DataRow
        Dim l_ReturnValue As Boolean
        Dim db As dDelChnlAccessLog

        Try

            db = New dDelChnlAccessLog
            ' If no table has been loaded yet, a lookup with key 0 supplies the table's columns,
            ' so that NewRow and FillRs have a schema to work with.
            If rsMain Is Nothing OrElse rsMain.Columns.Count = 0 Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                nRow = rsMain.NewRow()
                ' The new row goes in at index 0 because FillRs always writes row 0. In update
                ' mode no row is added, so row 0 must already hold the loaded record.
                rsMain.Rows.InsertAt(nRow, 0)
            End If
            FillRs()
            ' The returned Boolean from the data layer becomes this method's result unchanged.
            l_ReturnValue = db.InsertUpdateRecord(rsMain)
            db = Nothing
            InsertUpdateRecord = l_ReturnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function
End Class
