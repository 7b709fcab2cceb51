' Holds one product-status record for a branch (code, applicability, day-end and day-begin flags
' with their dates, nodes and user IDs) and moves it to and from the data layer in
' CBSData.dProductStatus. GetRecord loads a DataTable into rsMain and copies its first row into
' the properties through FillProperties. InsertUpdateRecord copies the properties back into the
' first row of rsMain through FillRs and hands the whole table to the data layer. rsMain is the
' state these methods share, so FillRs needs a table with at least one row already loaded.
Option Strict Off
Option Explicit On

Public Class bProductStatus
	Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
	
	''' <summary>
	''' Module name passed, with the method name, to every error wrapper call in this class.
	''' </summary>
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bProductStatus"
	'default property values
	Private mvarCode As Integer
	Private mvarBranchCode As Integer
	Private mvarApplicable As Short
	Private mvarDayend As Short
	''' <summary>
	''' Typed as Object so it can hold DBNull.Value for an empty column, which FillRs then writes
	''' back unchanged.
	''' </summary>
	Private mvarDayendDate As Object
	Private mvarDayEndNode As Integer
	Private mvarDayEndUserID As String
	Private mvarDayBegin As Short
	Private mvarDayBeginDate As Object
	Private mvarDayBeginUserID As String
	''' <summary>
	''' Table last returned by the data layer; GetRecord replaces it, and FillProperties and FillRs
	''' both read and write only its first row.
	''' </summary>
	Private rsMain As DataTable
	Private dr As DataRow
	
    Public Property code() As Integer
        Get
            code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Applicable() As Short
        Get
            Applicable = mvarApplicable
        End Get
        Set(ByVal Value As Short)
            mvarApplicable = Value
        End Set
    End Property

    Public Property Dayend() As Short
        Get
            Dayend = mvarDayend
        End Get
        Set(ByVal Value As Short)
            mvarDayend = Value
        End Set
    End Property

    Public Property DayendDate() As Object
        Get
            DayendDate = mvarDayendDate
        End Get
        Set(ByVal Value As Object)
            mvarDayendDate = Value
        End Set
    End Property

    Public Property DayEndNode() As Integer
        Get
            DayEndNode = mvarDayEndNode
        End Get
        Set(ByVal Value As Integer)
            mvarDayEndNode = Value
        End Set
    End Property

    Public Property DayEndUserID() As String
        Get
            DayEndUserID = mvarDayEndUserID
        End Get
        Set(ByVal Value As String)
            mvarDayEndUserID = Value
        End Set
    End Property

    Public Property DayBegin() As Short
        Get
            DayBegin = mvarDayBegin
        End Get
        Set(ByVal Value As Short)
            mvarDayBegin = Value
        End Set
    End Property

    Public Property DayBeginDate() As Object
        Get
            DayBeginDate = mvarDayBeginDate
        End Get
        Set(ByVal Value As Object)
            mvarDayBeginDate = Value
        End Set
    End Property

    Public Property DayBeginUserID() As String
        Get
            DayBeginUserID = mvarDayBeginUserID
        End Get
        Set(ByVal Value As String)
            mvarDayBeginUserID = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            ' Each null column becomes 0, "" or DBNull; with Option Strict Off the Object result
            ' of IIf is converted to the property's type on assignment.
            code = IIf(IsDBNull(rsMain.Rows(0).Item("Code")), 0, rsMain.Rows(0).Item("Code"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Applicable = IIf(IsDBNull(rsMain.Rows(0).Item("Applicable")), 0, rsMain.Rows(0).Item("Applicable"))
            Dayend = IIf(IsDBNull(rsMain.Rows(0).Item("Dayend")), 0, rsMain.Rows(0).Item("Dayend"))
            ' Dates stay DBNull instead of a default date, so an unset date goes back to the table
            ' as null.
            DayendDate = IIf(IsDBNull(rsMain.Rows(0).Item("DayendDate")), DBNull.Value, rsMain.Rows(0).Item("DayendDate"))
            DayEndNode = IIf(IsDBNull(rsMain.Rows(0).Item("DayEndNode")), 0, rsMain.Rows(0).Item("DayEndNode"))
            DayEndUserID = IIf(IsDBNull(rsMain.Rows(0).Item("DayEndUserID")), "", rsMain.Rows(0).Item("DayEndUserID"))
            DayBegin = IIf(IsDBNull(rsMain.Rows(0).Item("DayBegin")), 0, rsMain.Rows(0).Item("DayBegin"))
            DayBeginDate = IIf(IsDBNull(rsMain.Rows(0).Item("DayBeginDate")), DBNull.Value, rsMain.Rows(0).Item("DayBeginDate"))
            DayBeginUserID = IIf(IsDBNull(rsMain.Rows(0).Item("DayBeginUserID")), "", rsMain.Rows(0).Item("DayBeginUserID"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            dr.Item("Code") = code
            dr.Item("BranchCode") = BranchCode
            dr.Item("Applicable") = Applicable
            ' Mirrors FillProperties in reverse: 0 and "" are stored as DBNull, e.g. Dayend 0
            ' becomes a null column, while Code, BranchCode and Applicable are written even when
            ' 0.
            dr.Item("Dayend") = IIf(Dayend = 0, DBNull.Value, Dayend)
            dr.Item("DayendDate") = DayendDate
            dr.Item("DayEndNode") = IIf(DayEndNode = 0, DBNull.Value, DayEndNode)
            dr.Item("DayEndUserID") = IIf(DayEndUserID = "", DBNull.Value, DayEndUserID)
            dr.Item("DayBegin") = IIf(DayBegin = 0, DBNull.Value, DayBegin)
            dr.Item("DayBeginDate") = DayBeginDate
            dr.Item("DayBeginUserID") = IIf(DayBeginUserID = "", DBNull.Value, DayBeginUserID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim ds As CBSData.dProductStatus
        Dim bRet As Boolean
        Try

            ds = New CBSData.dProductStatus


            ' A new row is needed when nothing has been loaded yet or the caller asked for an
            ' insert; fetching code 0 for the branch supplies a table with the right columns to
            ' add the row to.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0, BranchCode)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The result comes straight from the data layer's save of the whole table.
            bRet = ds.InsertUpdateRecord(rsMain)
            Return bRet

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            ds = Nothing
        End Try
    End Function
	
	
    ''' <summary>
    ''' Returns True only when at least one row is found; otherwise it returns False and leaves the
    ''' properties as they were, but rsMain still holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As String, ByVal pBranchCode As Integer) As Boolean
        Dim mData As CBSData.dProductStatus
        Try
            mData = New CBSData.dProductStatus

            rsMain = mData.GetRecord(pCode, pBranchCode, Nothing)
            ' Rows.Count is used as a Boolean here, so any nonzero count counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            mData = Nothing
        End Try
    End Function
End Class
