Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Holds one rejection record for a transaction and saves it through dRejectReasonTrn. Errors from
''' any step are rethrown via LANVOVEXError, so callers get exceptions rather than a False result.
''' </summary>
Public Class bRejectReasonTrn
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRATINGREVISION"
    Dim rsMain As DataTable
    Public ErrorStr As String


    'property variables
    Private mvarReasonAuto As Integer 'local copy
    ''' <summary>
    ''' Object so it can carry DBNull. Unlike the other fields, it is written back unchanged rather
    ''' than mapped from a default value.
    ''' </summary>
    Private mvarTrnDate As Object 'local copy
    Private mvarProgid As Integer 'local copy
    Private mvarDailyauto As Integer 'local copy
    Private mvarAcNo As Double 'local copy
    Private mvarCustNo As Integer 'local copy
    Private mvarOpr As Integer 'local copy
    Private mvarReasoncode As String 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarKeyField1 As String 'local copy
    Private mvarKeyField2 As String 'local copy
    Private mvarterminalId As Integer 'local copy
    Private mvarStatus As Int16 'local copy

    Public Property ReasonAuto() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ReasonAuto
            ReasonAuto = mvarReasonAuto
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ReasonAuto = 5
            mvarReasonAuto = Value
        End Set
    End Property


    Public Property TrnDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.TrnDate
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TrnDate = 5
            mvarTrnDate = Value
        End Set
    End Property


    Public Property Progid() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Progid
            Progid = mvarProgid
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Progid = 5
            mvarProgid = Value
        End Set
    End Property


    Public Property Dailyauto() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Dailyauto
            Dailyauto = mvarDailyauto
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Dailyauto = 5
            mvarDailyauto = Value
        End Set
    End Property


    Public Property AcNo() As Double
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AcNo
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AcNo = 5
            mvarAcNo = Value
        End Set
    End Property


    Public Property CustNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CustNo
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CustNo = 5
            mvarCustNo = Value
        End Set
    End Property


    Public Property Opr() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Opr
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Opr = 5
            mvarOpr = Value
        End Set
    End Property


    ''' <summary>
    ''' The getter appends "" so an unset code comes back as "" rather than Nothing.
    ''' </summary>
    Public Property Reasoncode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Reasoncode
            Reasoncode = mvarReasoncode & ""
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Reasoncode = 5
            mvarReasoncode = Value
        End Set
    End Property


    Public Property Remarks() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Remarks
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Remarks = 5
            mvarRemarks = Value
        End Set
    End Property


    Public Property KeyField1() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.KeyField1
            KeyField1 = mvarKeyField1
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.KeyField1 = 5
            mvarKeyField1 = Value
        End Set
    End Property


    Public Property KeyField2() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.KeyField2
            KeyField2 = mvarKeyField2
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.KeyField2 = 5
            mvarKeyField2 = Value
        End Set
    End Property


    Public Property terminalId() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.terminalId
            terminalId = mvarterminalId
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.terminalId = 5
            mvarterminalId = Value
        End Set
    End Property


    Public Property Status() As Int16
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Status
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Status = 5
            mvarStatus = Value
        End Set
    End Property

    '--------------------------------------------------
    'Purpose        : To set the values to the property variables while getting values from database
    '--------------------------------------------------
    Private Sub FillProperties()
        Try
            ' With no table or no row the properties keep whatever values they held, and nothing
            ' is cleared.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                ' Null columns come back as 0 or "", mirroring FillRs, which turns those values
                ' into null. Each value is converted implicitly to the property's type, so a
                ' column whose content does not convert throws here.
                ReasonAuto = IIf(IsDBNull(.Item("ReasonAuto")), 0, .Item("ReasonAuto"))
                ' TrnDate keeps DBNull instead of a default, so it can hold null after a load.
                TrnDate = IIf(IsDBNull(.Item("TrnDate")), System.DBNull.Value, .Item("TrnDate"))
                Progid = IIf(IsDBNull(.Item("Progid")), 0, .Item("Progid"))
                Dailyauto = IIf(IsDBNull(.Item("Dailyauto")), 0, .Item("Dailyauto"))
                AcNo = IIf(IsDBNull(.Item("AcNo")), 0, .Item("AcNo"))
                CustNo = IIf(IsDBNull(.Item("CustNo")), 0, .Item("CustNo"))
                Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                Reasoncode = IIf(IsDBNull(.Item("Reasoncode")), "", .Item("Reasoncode"))
                Remarks = IIf(IsDBNull(.Item("Remarks")), "", .Item("Remarks"))
                KeyField1 = IIf(IsDBNull(.Item("KeyField1")), "", .Item("KeyField1"))
                KeyField2 = IIf(IsDBNull(.Item("KeyField2")), "", .Item("KeyField2"))
                terminalId = IIf(IsDBNull(.Item("terminalId")), 0, .Item("terminalId"))
                Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    '--------------------------------------------------
    'Purpose        : To set the values to the recordset variables while setting values to database
    '--------------------------------------------------
    Private Sub FillRs()
        Try
            ' Writes into row 0 only. With no table or no row nothing is written, and the save
            ' gets whatever rsMain holds.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                ' Zero and empty values go to the database as null, so a real 0 or "" cannot be
                ' stored. For example, Status 0 is saved as null and read back as 0, so the round
                ' trip keeps the value.
                .Item("ReasonAuto") = IIf(ReasonAuto = 0, System.DBNull.Value, ReasonAuto)

                .Item("TrnDate") = TrnDate

                .Item("Progid") = IIf(Progid = 0, System.DBNull.Value, Progid)

                .Item("Dailyauto") = IIf(Dailyauto = 0, System.DBNull.Value, Dailyauto)

                .Item("AcNo") = IIf(AcNo = 0, System.DBNull.Value, AcNo)

                .Item("CustNo") = IIf(CustNo = 0, System.DBNull.Value, CustNo)

                .Item("Opr") = IIf(Opr = 0, System.DBNull.Value, Opr)

                .Item("Reasoncode") = IIf(Reasoncode = "", System.DBNull.Value, Reasoncode)

                .Item("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)

                .Item("KeyField1") = IIf(KeyField1 = "", System.DBNull.Value, KeyField1)

                .Item("KeyField2") = IIf(KeyField2 = "", System.DBNull.Value, KeyField2)

                .Item("terminalId") = IIf(terminalId = 0, System.DBNull.Value, terminalId)

                .Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    '--------------------------------------------------
    'Purpose        : To get values from database
    '--------------------------------------------------
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try
            ErrorStr = ""
            Dim odbRejectReasonTrn As New dRejectReasonTrn
            rsMain = odbRejectReasonTrn.GetRecord(pCode)
            odbRejectReasonTrn = Nothing
            If (Not rsMain Is Nothing) AndAlso rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            Else
                ErrorStr = "Record not Found"
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    '--------------------------------------------------
    'Purpose        : To execute the add/update opearation of database
    '--------------------------------------------------
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim RetVal As Boolean = False
        Try
            Dim odbRejectReasonTrn As New dRejectReasonTrn

            ' A table with no columns or rows. In update mode without an earlier GetRecord, FillRs
            ' therefore writes nothing.
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) replaces rsMain with the data layer's table so the added row has
                ' its columns. If that lookup finds no row, ErrorStr is left as "Record not Found"
                ' although the insert goes ahead.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            Call FillRs()
            RetVal = odbRejectReasonTrn.InsertUpdateRecord(rsMain)
            ' Refreshes the properties from row 0 after the save, so any values the data layer
            ' wrote into the row are picked up.
            Call FillProperties()
            odbRejectReasonTrn = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        ' False only when the data layer reports it; failures arrive as exceptions instead.
        Return RetVal
    End Function
End Class
