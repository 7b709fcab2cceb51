' Keeps one record in a single-row DataTable and exposes its columns as typed properties.
' GetRecord pulls the row from dRATINGREVISION and copies it into the properties through
' FillProperties. InsertUpdateRecord copies the properties back into the row through FillRs, hands
' the table to dRATINGREVISION to save, then reloads the properties. rsMain is the state these
' calls share, so an update needs an earlier GetRecord to have loaded the row. GetList passes
' straight through to the data layer, and every failure is rethrown through LANVOVEXError tagged
' with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bRATINGREVISION
    Inherits BusinessCommon

    ''' <summary>
    ''' Module tag passed with each method name to LANVOVEXError so wrapped exceptions identify
    ''' where they arose.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRATINGREVISION"
    ''' <summary>
    ''' Table last returned by the data layer, or created empty by InsertUpdateRecord;
    ''' FillProperties and FillRs only ever touch Rows(0), and it keeps its contents between calls.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Cleared at the start of GetRecord and set to "Record not Found" when no row comes back; no
    ''' other method changes it.
    ''' </summary>
    Public ErrorStr As String

#Region "Class Properties"

    ''' <summary>
    ''' Zero here means no value: FillRs stores 0 as DBNull and FillProperties turns DBNull back
    ''' into 0, the same rule used by every numeric property below.
    ''' </summary>
    Private mvarCBSACNO As Double
    Public Property CBSACNO() As Double
        Get
            CBSACNO = mvarCBSACNO
        End Get
        Set(ByVal Value As Double)
            mvarCBSACNO = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as Object so it can carry DBNull as well as a date.
    ''' </summary>
    Private mvarAPPROVALDATE As Object
    Public Property APPROVALDATE() As Object
        Get
            APPROVALDATE = mvarAPPROVALDATE
        End Get
        Set(ByVal Value As Object)
            mvarAPPROVALDATE = Value
        End Set
    End Property


    Private mvarCode As Integer
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Private mvarOLDRATE As Decimal
    Public Property OLDRATE() As Decimal
        Get
            OLDRATE = mvarOLDRATE
        End Get
        Set(ByVal Value As Decimal)
            mvarOLDRATE = Value
        End Set
    End Property

    Private mvarNEWRATE As Decimal
    Public Property NEWRATE() As Decimal
        Get
            NEWRATE = mvarNEWRATE
        End Get
        Set(ByVal Value As Decimal)
            mvarNEWRATE = Value
        End Set
    End Property

    Private mvarNEWLIMIT As Decimal
    Public Property NEWLIMIT() As Decimal
        Get
            NEWLIMIT = mvarNEWLIMIT
        End Get
        Set(ByVal Value As Decimal)
            mvarNEWLIMIT = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded as an empty string when the column is null; FillRs writes it only when IsDate accepts
    ''' it, so "" or any non-date text is saved as DBNull.
    ''' </summary>
    Private mvarAPPLYDATE As Object
    Public Property APPLYDATE() As Object
        Get
            APPLYDATE = mvarAPPLYDATE
        End Get
        Set(ByVal Value As Object)
            mvarAPPLYDATE = Value
        End Set
    End Property

    Private mvarOPR As Integer
    Public Property OPR() As Integer
        Get
            OPR = mvarOPR
        End Get
        Set(ByVal Value As Integer)
            mvarOPR = Value
        End Set
    End Property

    Private mvarSPR As Integer
    Public Property SPR() As Integer
        Get
            SPR = mvarSPR
        End Get
        Set(ByVal Value As Integer)
            mvarSPR = Value
        End Set
    End Property

    Private mvarNODEID As Integer
    Public Property NODEID() As Integer
        Get
            NODEID = mvarNODEID
        End Get
        Set(ByVal Value As Integer)
            mvarNODEID = Value
        End Set
    End Property

    Private mvarSTATUS As Short
    Public Property STATUS() As Short
        Get
            STATUS = mvarSTATUS
        End Get
        Set(ByVal Value As Short)
            mvarSTATUS = Value
        End Set
    End Property

    Private mvarAuthorised As Short
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Private mvarAuthoNode As Integer
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Private mvarOldLimit As Decimal
    Public Property OldLimit() As Decimal
        Get
            OldLimit = mvarOldLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarOldLimit = Value
        End Set
    End Property
    
    Private mvarOldGrade As Short
    Public Property OldGrade() As Short
        Get
            OldGrade = mvarOldGrade
        End Get
        Set(ByVal Value As Short)
            mvarOldGrade = Value
        End Set
    End Property

    Private mvarNewGrade As Short
    Public Property NewGrade() As Short
        Get
            NewGrade = mvarNewGrade
        End Get
        Set(ByVal Value As Short)
            mvarNewGrade = Value
        End Set
    End Property

#End Region

    Private Sub FillProperties()
        Try
            ' With no row loaded the properties keep whatever values they already had.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                ' IIf evaluates both branches and returns Object. With Option Strict Off, each
                ' assignment converts at run time, so a column value outside the property's type
                ' (such as a STATUS above Short's range) throws and is rethrown through LANVOVEXError.
                CBSACNO = IIf(IsDBNull(.Item("CBSACNO")) = True, 0, .Item("CBSACNO"))
                ' Unlike the other columns, a null date stays DBNull rather than becoming a
                ' default value.
                APPROVALDATE = IIf(IsDBNull(.Item("APPROVALDATE")) = True, DBNull.Value, .Item("APPROVALDATE"))
                Code = IIf(IsDBNull(.Item("Code")) = True, 0, .Item("Code"))
                OLDRATE = IIf(IsDBNull(.Item("OLDRATE")) = True, 0, .Item("OLDRATE"))
                NEWRATE = IIf(IsDBNull(.Item("NEWRATE")) = True, 0, .Item("NEWRATE"))
                NEWLIMIT = IIf(IsDBNull(.Item("NEWLIMIT")) = True, 0, .Item("NEWLIMIT"))
                APPLYDATE = IIf(IsDBNull(.Item("APPLYDATE")) = True, "", .Item("APPLYDATE"))
                OPR = IIf(IsDBNull(.Item("OPR")) = True, 0, .Item("OPR"))
                SPR = IIf(IsDBNull(.Item("SPR")) = True, 0, .Item("SPR"))
                NODEID = IIf(IsDBNull(.Item("NODEID")) = True, 0, .Item("NODEID"))
                Authorised = IIf(IsDBNull(.Item("Authorised")) = True, 0, .Item("Authorised"))
                AuthoNode = IIf(IsDBNull(.Item("AuthoNode")) = True, 0, .Item("AuthoNode"))
                STATUS = IIf(IsDBNull(.Item("STATUS")) = True, 0, .Item("STATUS"))
                OldLimit = IIf(IsDBNull(.Item("OldLimit")) = True, 0, .Item("OldLimit"))
                OldGrade = IIf(IsDBNull(.Item("OldGrade")) = True, 0, .Item("OldGrade"))
                NewGrade = IIf(IsDBNull(.Item("NewGrade")) = True, 0, .Item("NewGrade"))
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try
    End Sub

    Private Sub FillRs()
        Try
            ' With no row there is nothing to write into, so the property values are not stored
            ' anywhere.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                ' A real zero can't be kept: for example NEWRATE 0 becomes DBNull here and reads
                ' back as 0, so the property round trip matches but the saved column is null.
                .Item("CBSACNO") = IIf(CBSACNO = 0, DBNull.Value, CBSACNO)
                ' Nothing is written as DBNull; any other value must be a date or DBNull.
                ' FillProperties loads a null as DBNull.
                .Item("APPROVALDATE") = IIf(IsNothing(APPROVALDATE), DBNull.Value, APPROVALDATE)
                .Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Item("OLDRATE") = IIf(OLDRATE = 0, DBNull.Value, OLDRATE)
                .Item("NEWRATE") = IIf(NEWRATE = 0, DBNull.Value, NEWRATE)
                .Item("NEWLIMIT") = IIf(NEWLIMIT = 0, DBNull.Value, NEWLIMIT)
                If IsDate(APPLYDATE) Then
                    .Item("APPLYDATE") = APPLYDATE
                Else
                    .Item("APPLYDATE") = DBNull.Value
                End If
                .Item("OPR") = IIf(OPR = 0, DBNull.Value, OPR)
                .Item("SPR") = IIf(SPR = 0, DBNull.Value, SPR)
                .Item("NODEID") = IIf(NODEID = 0, DBNull.Value, NODEID)
                .Item("STATUS") = IIf(STATUS = 0, DBNull.Value, STATUS)
                .Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
                .Item("OldLimit") = IIf(OldLimit = 0, DBNull.Value, OldLimit)
                .Item("OldGrade") = IIf(OldGrade = 0, DBNull.Value, OldGrade)
                .Item("NewGrade") = IIf(NewGrade = 0, DBNull.Value, NewGrade)
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Returns True and fills the properties when the data layer yields at least one row. An empty
    ''' or Nothing result returns False with ErrorStr set, leaving the old property values in place
    ''' but rsMain already replaced.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try
            ErrorStr = ""
            Dim dRATINGREVISION As New dRATINGREVISION
            rsMain = dRATINGREVISION.GetRecord(pCode)
            dRATINGREVISION = Nothing

            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                ErrorStr = "Record not Found"
                Return False
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' In Insert mode a fresh row is added to a table fetched by GetRecord(0); in any other mode
    ''' the row loaded by an earlier GetRecord is overwritten. UpdateMode is ByRef but not changed
    ''' here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim pUpdatedata As Boolean = False

        Try

            Dim dRATINGREVISION As New dRATINGREVISION

            ' Keeps rsMain non-null for the calls below; a new table has no columns or rows, so
            ' without an earlier load FillRs writes nothing in update mode.
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If (UpdateMode = DataUpdateEnum.Insert) Then
                ' Replaces rsMain with the data layer's result for code 0, so the row added next
                ' gets that table's columns.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            ' Properties go into Rows(0) only after the table and row exist.
            FillRs()


            pUpdatedata = dRATINGREVISION.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 so the properties reflect the row as it stands after the save,
            ' including the zero-to-null normalization FillRs applied.
            FillProperties()
            dRATINGREVISION = Nothing

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

        ' False only when the data layer reports it; exceptions never reach here because each is
        ' rethrown.
        Return pUpdatedata

    End Function

    ''' <summary>
    ''' pStatus and pForAuthorisation go unchanged to dRATINGREVISION.GetList, whose table is
    ''' returned as is; rsMain and the properties are not touched.
    ''' </summary>
    Public Function GetList(ByVal pStatus As Short, Optional ByVal pForAuthorisation As Boolean = False) As DataTable

        GetList = Nothing

        Try

            Dim dRATINGREVISION As New dRATINGREVISION

            GetList = dRATINGREVISION.GetList(pStatus, pForAuthorisation)
            dRATINGREVISION = Nothing

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try

    End Function

End Class
